''' <summary>
''' Builds a catalogue of retaining wall types and moves settings between a catalogue entry and a
''' wall object. SetDefaultWallTypeClasses fills the shared WallTypeClasses array with one
''' WallTypeClass per type constant. SetWallType configures each entry with its text, material and
''' display flags, section shape, steel profile code and recommended interface factors.
''' PassSettingsToWall copies a subset of those settings into a MOD_Walls.Wall and, for some wall
''' families, rederives the wall width and the first concrete section. DetermineWallTypeClassInteger
''' works the other way, inferring a catalogue index from a wall's flags and beam profile; because
''' several types reach the wall with identical settings, that inference does not always give back
''' the type that was passed. The array must be built before entries are read, and each build
''' replaces it rather than refreshing it.
''' </summary>
Module MOD_WallTypeClass
    ''' <summary>
    ''' Holds Nothing until SetDefaultWallTypeClasses runs. Afterwards it holds 49 entries, slots 0
    ''' to 48, and the entry in each slot describes the type whose TYPE_ constant equals that slot
    ''' number. Code that indexes it with a TYPE_ constant or with a result of
    ''' DetermineWallTypeClassInteger depends on that match. The Describe texts inside are fixed in
    ''' the language LangNumber selected while the array was built, so a later language change
    ''' appears only after the array is built again.
    ''' </summary>
    Public WallTypeClasses() As WallTypeClass
    ''' <summary>
    ''' Every call replaces the whole array with freshly built entries. Any change made to an entry
    ''' since the last build, such as FillWithConcrete switched on for WallTypeClasses(3), is
    ''' therefore gone once this runs again, and every entry is back to what SetWallType writes for
    ''' its type.
    ''' </summary>
    Public Sub SetDefaultWallTypeClasses()
        ' This instance only serves to call SetDefaultWallTypes, which rebuilds WallTypeClasses
        ' through ByRef. Objects taken from the old array earlier are not updated.
        Dim d As New HelixPile.MOD_WallTypeClass.WallTypeClass
        d.SetDefaultWallTypes(WallTypeClasses)


    End Sub

    ''' <summary>
    ''' Use this class to encapsulate all reference to "special" walls so that a lot of "if" can be avoided in the main code.
    ''' Encapsulating different wall in different classes would have been better, but too much work, so this is a temprorary workaround
    ''' to avoid too many and complex "if" in the main code, we may later find a better solution.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class WallTypeClass
        ''' <summary>
        ''' Codes for SteelBeamType. PassSettingsToWall turns each code into a Beam.Type and
        ''' UseDoubleChannel pair; 0 leaves Beam.Type untouched.
        ''' </summary>
        Public Const NoSteelBeam As Integer = 0
        Public Const IsSteelBeamType As Integer = 1
        ''' <summary>
        ''' Pipe code, turned into MOD_BEAM.TYPE_PIPE on the wall. Besides the soldier, secant,
        ''' tangent and SPTC pipe types, it is also the final value for the combined pipe types 28
        ''' and 46 and for the two box sheet types 31 and 32.
        ''' </summary>
        Public Const IsSteelPipeType As Integer = 2
        ''' <summary>
        ''' Single channel code. Types 4, 12 and 17 write it and then overwrite it in the very next
        ''' statement, so only the single channel types 5, 13, 19 and 24 end up holding it.
        ''' </summary>
        Public Const IsSteelChannelType As Integer = 3
        ''' <summary>
        ''' Double channel code, held by types 4, 12, 17 and 23. On the wall it becomes TYPE_UPN
        ''' with UseDoubleChannel True; the channel profile is the same as for a single channel,
        ''' only the flag differs.
        ''' </summary>
        Public Const IsDoubleChannelType As Integer = 4
        ''' <summary>
        ''' Rectangular hollow section code, turned into MOD_BEAM.TYPE_HSS by PassSettingsToWall.
        ''' IsSteelBeam returns False for it; only IsHSSsteelBeam reports it.
        ''' </summary>
        Public Const IsHSSsteelBeamType As Integer = 5
        Public Const IsDoubleHType As Integer = 6
        ''' <summary>
        ''' Text for showing the entry. Every Case of SetWallType assigns it, but PassSettingsToWall
        ''' does not pass it to the wall, and GetTypeDescription returns constant names instead of
        ''' this text, so nothing here identifies a type by its Describe.
        ''' </summary>
        Public Describe As String
        ''' <summary>
        ''' A wall family code copied to the wall first thing in PassSettingsToWall; both the
        ''' rescaling Select there and DetermineWallTypeClassInteger branch on it once it is on the
        ''' wall. Most Cases use a Wall_TYPE_ constant, but four take the number of a catalogue
        ''' constant: corrugated sheeting gets 12 from TYPE_Secant_DoubleChannel, the timber sheet
        ''' and the steel plate get 10 from TYPE_Secant_Pipe, and the vinyl sheet gets 11 from
        ''' TYPE_Secant_SoilMix. Those numbers are then compared with the Wall_TYPE_ Cases and the
        ''' literal 7.
        ''' </summary>
        Public WallType As Integer
        ''' <summary>
        ''' Copied unchanged to the wall. The value -1 appears for the constructor default, the
        ''' steel sheet pile, corrugated sheeting and the custom wall. DetermineWallTypeClassInteger
        ''' does not look at it, so two types that differ only in PileType come back as the same
        ''' index.
        ''' </summary>
        Public PileType As Integer
        ''' <summary>
        ''' The material flags, the Show flags, the fill switches other than FillWithConcrete,
        ''' EnableOffsetPiles, EnableSoldierPileEffects, IsSheetPile, IsBoxSheet and the other
        ''' descriptive Booleans are written by SetWallType, but PassSettingsToWall copies none of
        ''' them. From the catalogue entry, PassSettingsToWall only reads WallType, PileType,
        ''' IsReinforcedConcrete, IsPlainConcrete, HasSecondaryPile, SteelBeamType, FillWithConcrete
        ''' and ConcreteSectionType.
        ''' </summary>
        Public UsesConcreteMAT As Boolean
        Public ShowConcreteTAB As Boolean
        Public ShowConcreteEffective As Boolean
        Public UsesSteelMAT As Boolean
        Public UsesRebarMAT As Boolean
        ''' <summary>
        ''' True only for the three soil mix types 6, 11 and 18, and cleared for every other type by
        ''' the reset at the top of SetWallType. The wall learns it is soil mix through the pair
        ''' IsReinforcedConcrete and IsPlainConcrete, not through this field.
        ''' </summary>
        Public UsesUnreinforcedPileConcrete As Boolean
        Public UsesTimberMAT As Boolean
        ''' <summary>
        ''' Becomes the wall's UseReinforcement, which drives the first two tests in each branch of
        ''' DetermineWallTypeClassInteger and decides whether PassSettingsToWall recomputes W.W for
        ''' soldier, secant and tangent walls. It is True for the RC soldier, secant and tangent
        ''' piles, the diaphragms, the soil mix types and the combined type 46. It stays False for
        ''' type 35 even though that type uses rebar material.
        ''' </summary>
        Public IsReinforcedConcrete As Boolean
        ''' <summary>
        ''' True only in the soil mix types 6, 11 and 18, and there always together with
        ''' IsReinforcedConcrete. That True and True pair is what DetermineWallTypeClassInteger
        ''' reads as soil mix in the soldier, secant and tangent branches.
        ''' </summary>
        Public IsPlainConcrete As Boolean
        ''' <summary>
        ''' Holds one of the ConcSection_Type_ constants. PassSettingsToWall stamps it on every
        ''' diaphragm section, and for diaphragm walls it decides between capping Tw and setting Tw
        ''' to Bf. Only types 20, 40, 42 and 47 choose Rectangular, 29 chooses T_beam and 30
        ''' Reversed_T_beam; every other type keeps Circular.
        ''' </summary>
        Public ConcreteSectionType As Integer
        ''' <summary>
        ''' PassSettingsToWall and the Is helper functions ignore this flag and go by SteelBeamType
        ''' alone. A type with UsesSteelBeam False but a non-zero SteelBeamType, such as the box
        ''' sheets, still gives its wall a beam profile and makes IsSteelPipe return True.
        ''' </summary>
        Public UsesSteelBeam As Boolean
        Public SteelBeamType As Integer
        Public IsSheetPile As Boolean
        Public IsVinylSheet As Boolean
        ''' <summary>
        ''' ShowFillWithConcrete and ShowFillWithConcreteOptions are True only for the pipe types 3,
        ''' 10, 16 and 22. EnableFillWithConcrete is True for 10, 16 and 22 and also for the secant
        ''' beam types 9, 35, 37 and 44, where fill is enabled without being shown. Of the four fill
        ''' fields, only FillWithConcrete reaches the wall.
        ''' </summary>
        Public ShowFillWithConcrete As Boolean
        Public EnableFillWithConcrete As Boolean
        Public ShowFillWithConcreteOptions As Boolean
        Public FillWithConcrete As Boolean
        Public ImageIndex As Integer
        ''' <summary>
        ''' The constructor and every Case, TYPE_Custom included, set this to False, so no entry
        ''' built here holds True. A custom wall is recognised by WallType Wall_TYPE_Custom instead,
        ''' as DetermineWallTypeClassInteger does.
        ''' </summary>
        Public IsCustom As Boolean
        ''' <summary>
        ''' True for every soldier pile and tangent type and, among the SPTC types, only for the
        ''' pipe type 22. Secant, sheet, box, diaphragm, combined, custom, timber sheet, steel plate
        ''' and vinyl types leave it False.
        ''' </summary>
        Public EnableOffsetPiles As Boolean
        ''' <summary>
        ''' Set True by every soldier pile type, that is every type whose WallType is Wall_TYPE_MP,
        ''' and by no other type. The remaining types either set it False outright or keep the False
        ''' written by the reset at the top of SetWallType.
        ''' </summary>
        Public EnableSoldierPileEffects As Boolean
        Public IsCombinedSheetPileWall As Boolean
        Public IsBoxSheet As Boolean
        Public HasSecondaryPile As Boolean
        ''' <summary>
        ''' True only for TYPE_CORRUGATED_SHEET. The reset at the top of SetWallType clears it for
        ''' every other type, so reconfiguring an entry away from corrugated sheeting removes the
        ''' flag.
        ''' </summary>
        Public HasCorrugatedSheet As Boolean
        ''' <summary>
        ''' Field initialisers run before Sub New, so a new object holds 0.66 and 0.8 with no RC
        ''' option. SetWallType overwrites all three.
        ''' </summary>
        Public RecommendedInterface As Double = 0.66
        Public RecommendedIterfaceRC As Double = 0.8
        Public HasRCInterfaceOption As Boolean = False
        ''' <summary>
        ''' The defaults describe a plain steel sheet pile wall. Fields not assigned here, such as
        ''' UsesTimberMAT, HasSecondaryPile and IsVinylSheet, start False.
        ''' </summary>
        Sub New()
            Me.ImageIndex = 0
            Describe = "Sheet pile wall"
            ' Matches the WallType of TYPE_SheetPile, but the constructor does not run
            ' SetWallType. A bare new object therefore differs from the type 7 entry: its Describe
            ' is "Sheet pile wall" rather than the type 7 text, and its RecommendedIterfaceRC is
            ' 0.8 where type 7 writes 0.66.
            Me.WallType = Wall_TYPE_SP
            Me.PileType = -1
            Me.UsesConcreteMAT = False
            Me.ShowConcreteTAB = False
            Me.ShowConcreteEffective = False
            Me.UsesRebarMAT = False
            Me.UsesSteelMAT = True
            IsReinforcedConcrete = False
            IsPlainConcrete = False
            ' ConcSection_Type_Circular is 4, not 0. A field left at the Integer default would
            ' read as Rectangular, so this explicit assignment is what makes circular the starting
            ' shape.
            ConcreteSectionType = Me.ConcSection_Type_Circular
            Me.IsSheetPile = True
            Me.UsesSteelBeam = False
            ' 0 is NoSteelBeam. An entry that keeps this value makes PassSettingsToWall clear
            ' UseDoubleChannel but leave the wall's Beam.Type as it was.
            Me.SteelBeamType = 0

            Me.ShowFillWithConcrete = False
            Me.FillWithConcrete = False
            Me.ShowFillWithConcreteOptions = False
            Me.EnableFillWithConcrete = False
            Me.IsCustom = False
            Me.EnableOffsetPiles = False
            Me.EnableSoldierPileEffects = False
        End Sub

        ''' <summary>
        ''' Fills W with one entry for every type constant from 0 to TYPE_STEELPLATE, replacing
        ''' whatever W held before.
        ''' </summary>
        Public Sub SetDefaultWallTypes(ByRef W() As WallTypeClass)
            ' W is ByRef, so the caller's variable receives the new array. With ByVal, the ReDim
            ' would replace only the local parameter, and WallTypeClasses would keep its old
            ' contents.
            ReDim W(Me.TYPE_STEELPLATE)
            ' GetUpperBound(0) is TYPE_STEELPLATE, 48, so the loop runs 49 times, once for each
            ' slot.
            For icontr = 0 To W.GetUpperBound(0)
                ' A fresh object for each slot means SetWallType starts from the constructor
                ' defaults. Fields a Case leaves unassigned therefore hold those defaults rather
                ' than values left from some other type; for example, SteelBeamType stays 0 in the
                ' soil mix, sheet pile, diaphragm and timber types.
                W(icontr) = New WallTypeClass
                W(icontr).ImageIndex = icontr
                ' The entry configures itself, acting both as the instance that supplies the
                ' constants and as the target W. Any instance could serve as Me here, because the
                ' TYPE_ and ConcSection_ values are constants and SetWallType reads no other field
                ' of Me.
                W(icontr).SetWallType(W(icontr), icontr)
                W(icontr).ImageIndex = icontr

            Next

        End Sub


        ''' <summary>
        ''' Writes the settings of type iType into W, which may be any instance, not only Me. Me
        ''' only supplies the constants.
        ''' </summary>
        Public Sub SetWallType(ByRef W As WallTypeClass, ByRef iType As Integer)
            ' Only the fields reset here, plus those the chosen Case assigns, are written.
            ' HasSecondaryPile and IsVinylSheet are not among the resets; they are only ever set
            ' True, by their own Cases.
            W.EnableSoldierPileEffects = False
            W.IsCombinedSheetPileWall = False
            W.UsesUnreinforcedPileConcrete = False
            W.IsBoxSheet = False
            W.UsesTimberMAT = False
            W.HasCorrugatedSheet = False
            ' Many Cases set no interface values and so keep these: 0.8 for both and no RC option.
            ' TYPE_SECANT_HS and the tangent, diaphragm and SPTC types are examples. The
            ' constructor's 0.66 for RecommendedInterface never survives a call to this method.
            W.RecommendedIterfaceRC = 0.8
            W.RecommendedInterface = 0.8
            W.HasRCInterfaceOption = False

            ' An iType with no Case leaves W with the constructor defaults plus the resets above,
            ' for example Describe "Sheet pile wall" and WallType Wall_TYPE_SP. Cases match by
            ' value, so their order here does not matter.
            Select Case iType
                ' Types 0 and 40 are the only soldier pile types with IsReinforcedConcrete True
                ' and IsPlainConcrete False. After PassSettingsToWall,
                ' DetermineWallTypeClassInteger therefore returns 0 for a wall built from either
                ' of them.
                Case Me.TYPE_SP_ReinforcedConcrete
                    ' LangNumber 1 selects the Italian text and any other value selects the
                    ' English. Several Italian texts are shared between types, such as the four
                    ' combined sheet pile walls, so in that language Describe alone does not tell
                    ' the types apart.
                    If LangNumber = 1 Then
                        W.Describe = "Pali armati con rinforzi"
                    Else
                        W.Describe = "Reinforced concrete soldier pile wall"
                    End If
                    ' With Wall_TYPE_MP and IsReinforcedConcrete True below, PassSettingsToWall
                    ' rederives W.W from the first section. For example, H = 0.8 with ConvDX = 100
                    ' gives W.W = 80.
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_RC
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.SteelBeamType = 0
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.8
                ' Rectangular variant of type 0. Passing it to a wall and reading the index back
                ' gives 0, not 40, because the only thing that differs on the wall is the
                ' diaphragm sections' Type, and DetermineWallTypeClassInteger does not read it.
                Case Me.TYPE_SP_RECT
                    If LangNumber = 1 Then
                        W.Describe = "Pali armati con rinforzi"
                    Else
                        W.Describe = "Reinforced concrete (rect) soldier pile wall"
                    End If
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_RC
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Rectangular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.SteelBeamType = 0
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    ' The rectangular RC soldier pile recommends 0.5, while the circular one
                    ' recommends 0.8.
                    W.RecommendedIterfaceRC = 0.5
                    W.RecommendedInterface = 0.5
                ' A wall built from this type has UseReinforcement False and Beam.Type TYPE_I.
                ' DetermineWallTypeClassInteger sends such a wall to the final Else of its soldier
                ' pile branch, which returns 1, so this type survives the round trip.
                Case Me.TYPE_SP_SteelBeam_H
                    If LangNumber = 1 Then
                        W.Describe = "Profili metallici con rinforzi"
                    Else
                        W.Describe = "Soldier pile wall with steel I beam"
                    End If
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    ' With HasRCInterfaceOption True, ReturnInterfaceR chooses between this 0.8
                    ' and the 0.66 below by comparing the concrete diameter with the beam size.
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = True
                Case Me.TYPE_SP_HS
                    If LangNumber = 1 Then
                        W.Describe = "Profili metallici con HS rinforzi"
                    Else
                        W.Describe = "Soldier pile wall with steel rect beam (HS)"
                    End If
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsHSSsteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = True
                ' Types 1, 2 and 36 are the only ones with HasRCInterfaceOption True. All three
                ' pair 0.66 for the plain steel case with 0.8 for the case where the concrete
                ' diameter exceeds the beam size.
                Case Me.TYPE_SP_SteelPipe_Empty
                    If LangNumber = 1 Then
                        W.Describe = "Micropali (senza riempimento) con rinforzi"
                    Else
                        W.Describe = "Soldier pile wall with empty steel pipe"
                    End If
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_Micropali
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelPipeType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = True
                Case Me.TYPE_SP_SteelPile_Concrete
                    If LangNumber = 1 Then
                        W.Describe = "Micropali (senza riempimento) con rinforzi"
                    Else
                        W.Describe = "Profili con cmcropali (con riempimento) con rinforzi"
                    End If
                    W.WallType = Wall_TYPE_MP
                    ' The pile type separates this filled pipe from the empty one of type 2. With
                    ' HasRCInterfaceOption False, ReturnInterfaceR returns 0.8 here whatever
                    ' diameters it is given, while type 2 can return 0.66 or 0.8.
                    W.PileType = Pile_TYPE_Micropali_con_Riemp
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelPipeType
                    W.ShowFillWithConcrete = True
                    W.ShowFillWithConcreteOptions = True
                    ' Fill is switched on, but EnableFillWithConcrete stays False.
                    ' PassSettingsToWall passes FillWithConcrete on, so
                    ' DetermineWallTypeClassInteger recognises this wall as 3. The empty pipe type
                    ' 2 sets the value False and is recognised as 2.
                    W.FillWithConcrete = True
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.8
                    W.HasRCInterfaceOption = False
                ' After PassSettingsToWall, a wall of this type has UseReinforcement False,
                ' Beam.Type TYPE_UPN and UseDoubleChannel True, which
                ' DetermineWallTypeClassInteger maps back to 4.
                Case Me.TYPE_SP_SteelDoubleChannel
                    If LangNumber = 1 Then
                        W.Describe = "Profili a doppio C con rinforzi"
                    Else
                        W.Describe = "Soldier pile wall with double channels"
                    End If
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_Double_Channel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsSteelChannelType
                    W.SteelBeamType = Me.IsDoubleChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.8
                    W.HasRCInterfaceOption = False
                ' Recognised back as 5, because TYPE_UPN arrives with UseDoubleChannel False.
                ' PassSettingsToWall clears that flag before its profile Select, so a wall that
                ' previously had a double channel does not keep it.
                Case Me.TYPE_SP_SteelSingleChannel
                    If LangNumber = 1 Then
                        W.Describe = "Profili a C singoli con rinforzi "
                    Else
                        W.Describe = "Soldier pile wall with single channel"
                    End If
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_Single_Channel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsSteelChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.8
                    W.HasRCInterfaceOption = False
                ' SteelBeamType is not assigned in this Case. An entry being reconfigured from
                ' another type keeps its previous profile code, and PassSettingsToWall would then
                ' still set a beam profile on the wall; a freshly constructed entry has 0. The
                ' same holds for every Case that does not write SteelBeamType.
                Case Me.TYPE_SP_SoilMix
                    If LangNumber = 1 Then
                        W.Describe = "Pali senza armatura con rinforzi"
                    Else
                        W.Describe = "Soldier pile wall with soil mix piles"
                    End If
                    ' Soil mix sets both IsReinforcedConcrete and IsPlainConcrete True. The wall
                    ' receives IsReinforcedConcrete and IsPlainConcrete, so both reach it True.
                    W.UsesUnreinforcedPileConcrete = True
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_SoilMix
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = True
                    W.ShowConcreteEffective = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.8
                    W.HasRCInterfaceOption = False
                ' DetermineWallTypeClassInteger returns the literal 7 for every Wall_TYPE_SP wall,
                ' and that literal equals this constant, so steel sheet pile walls come back as
                ' this type whatever their other flags hold.
                Case Me.TYPE_SheetPile
                    If LangNumber = 1 Then
                        W.Describe = "Palancole"
                    Else
                        W.Describe = "Steel sheet pile wall"
                    End If
                    W.WallType = Wall_TYPE_SP
                    W.PileType = -1
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    ' EnableSoldierPileEffects is not set in this Case and stays False from the
                    ' reset.
                    W.EnableOffsetPiles = False
                    W.RecommendedIterfaceRC = 0.66
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_CORRUGATED_SHEET
                    If LangNumber = 1 Then
                        W.Describe = "Palancole corrugated"
                    Else
                        W.Describe = "Corrugated sheeting"
                    End If
                    W.WallType = Me.TYPE_Secant_DoubleChannel
                    W.PileType = -1
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    ' Corrugated sheeting is flagged IsSheetPile but sets no material flag.
                    ' HasCorrugatedSheet is the only field that separates it from the other sheet
                    ' types, and PassSettingsToWall does not pass that field on.
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.HasCorrugatedSheet = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.RecommendedIterfaceRC = 0.66
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = False
                ' The secant branch of DetermineWallTypeClassInteger returns the literal 8 for a
                ' reinforced, non-plain wall, which equals this constant. Type 34 differs on the
                ' wall only in HasReinforcedSecondaryPile, which that function does not read, so a
                ' type 34 wall also comes back as 8.
                Case Me.TYPE_Secant_RC
                    If LangNumber = 1 Then
                        W.Describe = "Pali secanti armati"
                    Else
                        W.Describe = "Secant pile wall with reinforced concrete piles"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.PileType = Pile_TYPE_RC
                    W.UsesUnreinforcedPileConcrete = False
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ShowConcreteEffective = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.8
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_Secant_RC_Reinforced2nd
                    If LangNumber = 1 Then
                        W.Describe = "Pali secanti armati"
                    Else
                        W.Describe = "Secant pile wall all piles reinforced concrete"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.PileType = Pile_TYPE_RC
                    W.UsesUnreinforcedPileConcrete = False
                    ' HasSecondaryPile reaches the wall as HasReinforcedSecondaryPile. This method
                    ' never sets it False.
                    W.HasSecondaryPile = True
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ShowConcreteEffective = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.8
                    W.HasRCInterfaceOption = False
                ' As the final Else of the secant branch, 9 is the result for any secant wall
                ' without reinforcement whose profile is neither pipe nor UPN. Walls built from
                ' types 35, 37 and 44 are therefore recognised as this type too.
                Case Me.TYPE_Secant_Hbeam
                    If LangNumber = 1 Then
                        W.Describe = "Pali secanti armati con profili metallici"
                    Else
                        W.Describe = "Secant pile wall with steel I beam"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.8
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_SECANT_HS
                    If LangNumber = 1 Then
                        W.Describe = "Pali secanti armati con profili HS metallici"
                    Else
                        W.Describe = "Secant pile wall with steel rect beam (HS)"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsHSSsteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                Case Me.TYPE_Secant_Hbeam_Reinforced2nd
                    If LangNumber = 1 Then
                        W.Describe = "Pali secanti armati con profili metallici"
                    Else
                        W.Describe = "Secant pile wall w. steel I beam, + reinf. secondary piles"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = Pile_TYPE_Beam
                    W.HasSecondaryPile = True
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    ' Rebar material is switched on for the reinforced secondary piles, yet
                    ' IsReinforcedConcrete stays False. The wall therefore gets UseReinforcement
                    ' False, and PassSettingsToWall does not recompute W.W for it.
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                Case Me.TYPE_Secant_Pipe
                    If LangNumber = 1 Then
                        W.Describe = "  Pali secanti Micropali (con riempimento)"
                    Else
                        W.Describe = "Secant pile wall with concrete filled steel pipe"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = Pile_TYPE_Micropali_con_Riemp
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelPipeType
                    W.ShowFillWithConcrete = True
                    W.ShowFillWithConcreteOptions = True
                    ' Filling is offered and enabled here but off by default. The soldier pile and
                    ' SPTC pipe types differ in this: they start filled.
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' Uses the same flag pattern as soil mix types 6 and 18: IsReinforcedConcrete and
                ' IsPlainConcrete both True. The secant branch of DetermineWallTypeClassInteger
                ' maps that pair back to this constant.
                Case Me.TYPE_Secant_SoilMix
                    If LangNumber = 1 Then
                        W.Describe = "Pali secanti non armati "
                    Else
                        W.Describe = "Secant pile wall with soil mix (unreinforced concrete)"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.UsesUnreinforcedPileConcrete = True
                    W.PileType = Pile_TYPE_SoilMix
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = True
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                Case Me.TYPE_Secant_DoubleChannel
                    If LangNumber = 1 Then
                        W.Describe = "Pali secanti armati con profili a doppio C "
                    Else
                        W.Describe = "Secant pile wall with double channels"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = Pile_TYPE_Double_Channel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsSteelChannelType
                    W.SteelBeamType = Me.IsDoubleChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                Case Me.TYPE_Secant_SingleChannel
                    If LangNumber = 1 Then
                        W.Describe = "Pali secanti armati con profili a C singoli"
                    Else
                        W.Describe = "Secant pile wall with single channel"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = Pile_TYPE_Single_Channel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsSteelChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' Recognised back as 14 through the first test of the tangent branch. Because
                ' UseReinforcement reaches the wall True, PassSettingsToWall rederives W.W from
                ' Diaphragm(0).H for this type.
                Case Me.TYPE_Tangent_RC
                    If LangNumber = 1 Then
                        W.Describe = "Pali allineati armati"
                    Else
                        W.Describe = "Tangent pile wall with reinforced concrete piles"
                    End If
                    W.WallType = Wall_TYPE_PALI_TANG
                    W.PileType = Pile_TYPE_RC
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                Case Me.TYPE_Tangent_Hbeam
                    If LangNumber = 1 Then
                        W.Describe = "Pali allineati armati con profili metallici"
                    Else
                        W.Describe = "Tangent pile wall with steel I beam"
                    End If
                    W.WallType = Wall_TYPE_PALI_TANG
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' HSS walls fall to the final Else of the tangent branch and come back as 15. Type
                ' 37 comes back as 9 in the secant branch and type 36 as 1 in the soldier pile
                ' branch in the same way.
                Case Me.TYPE_TANGENT_HS
                    If LangNumber = 1 Then
                        W.Describe = "Pali allineati armati con profili HS metallici"
                    Else
                        W.Describe = "Tangent pile wall with steel rect beam HS"
                    End If
                    W.WallType = Wall_TYPE_PALI_TANG
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsHSSsteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' The tangent branch maps every pipe wall to this type whatever FillWConcrete
                ' holds. Unlike in the soldier pile branch, the fill setting here does not change
                ' the recognised type.
                Case Me.TYPE_Tangent_PipesConcrete
                    If LangNumber = 1 Then
                        W.Describe = "Micropali (con riempimento)"
                    Else
                        W.Describe = "Tangent pile wall with concrete filled steel pipe"
                    End If
                    W.WallType = Wall_TYPE_PALI_TANG
                    W.PileType = Pile_TYPE_Micropali_con_Riemp
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelPipeType
                    W.ShowFillWithConcrete = True
                    W.ShowFillWithConcreteOptions = True
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                Case Me.TYPE_Tangent_DoubleChannels
                    If LangNumber = 1 Then
                        W.Describe = "Pali allineati armati con profili a doppio C"
                    Else
                        W.Describe = "Tangent pile wall with double channels"
                    End If
                    W.WallType = Wall_TYPE_PALI_TANG
                    W.PileType = Pile_TYPE_Double_Channel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsSteelChannelType
                    W.SteelBeamType = Me.IsDoubleChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                Case Me.TYPE_Tangent_SoilMix
                    If LangNumber = 1 Then
                        W.Describe = "Pali allineati non armati"
                    Else
                        W.Describe = "Tangent pile wall with soil mix (unreinforced concrete)"
                    End If
                    W.UsesUnreinforcedPileConcrete = True
                    W.WallType = Wall_TYPE_PALI_TANG
                    W.PileType = Pile_TYPE_SoilMix
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = True
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                Case Me.TYPE_Tangent_SingleChannel
                    If LangNumber = 1 Then
                        W.Describe = "Pali allineati armati con profili a C singoli"
                    Else
                        W.Describe = "Tangent pile wall with single channel"
                    End If
                    W.WallType = Wall_TYPE_PALI_TANG
                    W.PileType = Pile_TYPE_Single_Channel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsSteelChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                Case Me.TYPE_Diaphragm_RECT
                    If LangNumber = 1 Then
                        W.Describe = "Diaframmi "
                    Else
                        W.Describe = "Diaphragm wall (slurry wall US)"
                    End If
                    W.WallType = Wall_TYPE_DIAF
                    W.PileType = Pile_TYPE_RC
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Rectangular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                Case Me.TYPE_Diaphragm_Tsection
                    If LangNumber = 1 Then
                        W.Describe = "T-Diaframmi "
                    Else
                        W.Describe = "T-Diaphragm wall (slurry wall US)"
                    End If
                    W.WallType = Wall_TYPE_DIAF
                    W.PileType = Pile_TYPE_RC
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_T_beam
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                Case Me.TYPE_Diaphragm_TsectionInverted
                    If LangNumber = 1 Then
                        W.Describe = "T-Diaframmi (reverso)"
                    Else
                        W.Describe = "T-Diaphragm wall - inverted (slurry wall US)"
                    End If
                    W.WallType = Wall_TYPE_DIAF
                    W.PileType = Pile_TYPE_RC
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Reversed_T_beam
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' Recognised back as 21 through the final Else of the SPTC branch. That Else also
                ' catches type 47, whose TYPE_I profile is neither pipe nor UPN, and any SPTC wall
                ' with an HSS profile.
                Case Me.TYPE_SPTC_Hbeam
                    If LangNumber = 1 Then
                        W.Describe = "Paratie SPTC con profili metallici"
                    Else
                        W.Describe = "SPTC wall with steel I beam"
                    End If
                    W.WallType = Wall_TYPE_SPTC
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' The only SPTC type with EnableOffsetPiles True.
                Case Me.TYPE_SPTC_PIPES
                    If LangNumber = 1 Then
                        W.Describe = "Paratie SPTC con micropali (con riempimento)"
                    Else
                        W.Describe = "SPTC wall with steel pipe filled with concrete"
                    End If
                    W.WallType = Wall_TYPE_SPTC
                    W.PileType = Pile_TYPE_Micropali_con_Riemp
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelPipeType
                    W.ShowFillWithConcrete = True
                    W.ShowFillWithConcreteOptions = True
                    W.FillWithConcrete = True
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                Case Me.TYPE_SPTC_DoubleChannels
                    If LangNumber = 1 Then
                        W.Describe = " Paratie SPTC con profili a doppio C"
                    Else
                        W.Describe = "SPTC with double channels"
                    End If
                    W.WallType = Wall_TYPE_SPTC
                    W.PileType = Pile_TYPE_Double_Channel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsDoubleChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                Case Me.TYPE_SPTC_DoubleBeams
                    If LangNumber = 1 Then
                        W.Describe = " Paratie SPTC con profili a doppio H"
                    Else
                        W.Describe = "SPTC with double H beams"
                    End If
                    W.WallType = Wall_TYPE_SPTC
                    W.PileType = Pile_TYPE_Double_Channel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    ' This type pairs a rectangular concrete section with the double channel pile
                    ' type and SteelBeamType IsDoubleHType.
                    W.ConcreteSectionType = Me.ConcSection_Type_Rectangular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsDoubleHType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                Case Me.TYPE_SPTC_SingleChannels
                    If LangNumber = 1 Then
                        W.Describe = "Paratie SPTC con profili a C singoli"
                    Else
                        W.Describe = "SPTC wall with single channel"
                    End If
                    W.WallType = Wall_TYPE_SPTC
                    W.PileType = Pile_TYPE_Single_Channel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsSteelChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' Recognised back as 25 through the Wall_TYPE_Custom branch. For custom walls,
                ' PassSettingsToWall leaves W.W and the first section's Tw alone, but it still
                ' stamps ConcSection_Type_Circular on every diaphragm section.
                Case Me.TYPE_Custom
                    If LangNumber = 1 Then
                        W.Describe = "Paratia personalizzata"
                    Else
                        W.Describe = "Custom wall - user defined"
                    End If
                    W.WallType = Wall_TYPE_Custom
                    W.PileType = -1
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.RecommendedIterfaceRC = 0.66
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_Combined_SheetPile_SingleH
                    If LangNumber = 1 Then
                        W.Describe = "Palancole combinate"
                    Else
                        W.Describe = "Combined sheet pile wall, single king pile"
                    End If
                    W.WallType = Wall_TYPE_ComboSP
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelBeamType
                    ' The array is sized by the highest type constant, TYPE_STEELPLATE = 48,
                    ' giving slots 0 to 48, so each catalogue entry sits at the index equal to its
                    ' type constant. A new type with a higher number must also become the bound
                    ' here, or it gets no slot. ReDim without Preserve replaces the whole array,
                    ' so earlier entries are dropped.
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    ' ImageIndex equals the slot, and so the type constant. SetWallType does not
                    ' assign it.
                    W.EnableFillWithConcrete = False
                    ' SetWallType only reads iType, so passing the loop counter ByRef leaves the
                    ' loop unchanged. Every number from 0 to 48 has a Case, so no slot is left
                    ' with only the constructor defaults.
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    ' IsCombinedSheetPileWall is set True only by the four combined types; the
                    ' reset at the top clears it for every other type.
                    W.IsCombinedSheetPileWall = True
                    W.RecommendedIterfaceRC = 0.66
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_Combined_SheetPile_DoubleH
                    If LangNumber = 1 Then
                        W.Describe = "Palancole combinate"
                    Else
                        W.Describe = "Combined sheet pile wall with double king piles"
                    End If
                    W.WallType = Wall_TYPE_ComboSP
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    ' This second write replaces the IsSteelBeamType set a few statements earlier.
                    ' The wall therefore gets TYPE_I with UseDoubleChannel True, and IsSteelBeam
                    ' still returns True for the entry.
                    W.SteelBeamType = Me.IsDoubleHType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = True
                    W.RecommendedIterfaceRC = 0.66
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = False
                ' PileType here is Pile_TYPE_Double_Channel while SteelBeamType is the pipe code.
                ' The wall's Beam.Type becomes TYPE_PIPE, and UseDoubleChannel stays False.
                Case Me.TYPE_Combined_SheetPile_Pipes
                    If LangNumber = 1 Then
                        W.Describe = "Palancole combinate"
                    Else
                        W.Describe = "Combined sheet pile wall with pipe king piles"
                    End If
                    W.WallType = Wall_TYPE_ComboSP
                    W.PileType = Pile_TYPE_Double_Channel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelPipeType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = True
                    W.RecommendedIterfaceRC = 0.66
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = False
                ' The only combined type with concrete flags. IsReinforcedConcrete True makes the
                ' wall's UseReinforcement True, but PassSettingsToWall does nothing to W.W or the
                ' first section for Wall_TYPE_ComboSP, so the width is not rederived as it is for
                ' reinforced soldier, secant and tangent walls.
                Case Me.TYPE_Combined_SheetPile_PipeFilledConcrete
                    If LangNumber = 1 Then
                        W.Describe = "Palancole combinate"
                    Else
                        W.Describe = "Combined sheet pile wall with RC pipe king piles"
                    End If
                    W.WallType = Wall_TYPE_ComboSP
                    W.PileType = Pile_TYPE_Micropali_con_Riemp
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsSteelPipeType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = True
                    W.RecommendedIterfaceRC = 0.66
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_SheetPiles_BoxZ
                    If LangNumber = 1 Then
                        W.Describe = "Palancole box z"
                    Else
                        W.Describe = "Z shape box sheet piles"
                    End If
                    W.WallType = Wall_TYPE_BoxSheet
                    W.PileType = Pile_TYPE_Double_Channel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.SteelBeamType = Me.IsSteelPipeType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = False
                    ' Box sheets are not flagged as IsSheetPile; IsBoxSheet marks them instead.
                    W.IsBoxSheet = True
                    W.RecommendedIterfaceRC = 0.66
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_SheetPiles_DoubleBoxU
                    If LangNumber = 1 Then
                        W.Describe = "Palancole doppio U"
                    Else
                        W.Describe = "Double U box sheet piles"
                    End If
                    W.WallType = Wall_TYPE_BoxSheet
                    W.PileType = Pile_TYPE_Double_Channel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.SteelBeamType = Me.IsSteelPipeType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = False
                    W.IsBoxSheet = True
                    W.RecommendedIterfaceRC = 0.66
                    W.RecommendedInterface = 0.66
                    W.HasRCInterfaceOption = False
                ' No SteelBeamType is assigned, so a fresh entry keeps 0 and PassSettingsToWall
                ' leaves the wall's Beam.Type as it was. DetermineWallTypeClassInteger then
                ' chooses among 1 to 5 from that leftover profile: a pipe gives 2 or 3, UPN gives
                ' 4 or 5, and anything else gives 1.
                Case Me.TYPE_SP_TimberPile
                    ' The timber, steel plate and vinyl types have one English description for
                    ' every language.
                    W.Describe = "Timber pile soldier pile wall"
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_Timber
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    ' UsesTimberMAT is set True only by the two timber soldier pile types and the
                    ' timber sheet. The reset clears it for every other type.
                    W.UsesTimberMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.5
                    W.RecommendedInterface = 0.5
                    W.HasRCInterfaceOption = False
                Case Me.Type_SheetTimber
                    W.Describe = "Timber sheet pile"
                    W.WallType = Me.TYPE_Secant_Pipe
                    W.PileType = Pile_TYPE_Timber
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.UsesTimberMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.EnableSoldierPileEffects = False
                    W.RecommendedIterfaceRC = 0.5
                    W.RecommendedInterface = 0.5
                    W.HasRCInterfaceOption = False
                ' PileType is Pile_TYPE_RC, but IsReinforcedConcrete and IsPlainConcrete are both
                ' False, so the wall gets UseReinforcement False.
                Case Me.TYPE_STEELPLATE
                    W.Describe = "Steel plate"
                    W.WallType = Me.TYPE_Secant_Pipe
                    W.PileType = Pile_TYPE_RC
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.UsesTimberMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.EnableSoldierPileEffects = False
                    W.RecommendedIterfaceRC = 0.5
                    W.RecommendedInterface = 0.5
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_SheetVinyl
                    W.Describe = "Vinyl sheet pile"
                    W.WallType = Me.TYPE_Secant_SoilMix
                    W.PileType = Pile_TYPE_RC
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.UsesTimberMAT = False
                    W.IsVinylSheet = True 'specify that it's vinyl sheet, otherwise it throws a warning for concrete property missing in setup as it's a sheet pile w.o. geometry
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    ' Vinyl is flagged IsSheetPile like steel sheets and corrugated sheeting, but
                    ' with none of the concrete, rebar, steel or timber material flags set.
                    W.IsSheetPile = True
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.EnableSoldierPileEffects = False
                    W.RecommendedIterfaceRC = 0.5
                    W.RecommendedInterface = 0.5
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_SP_TimberRect
                    W.Describe = "Timber pile soldier pile wall"
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_Timber
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.UsesTimberMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    ' This type differs from TYPE_SP_TimberPile only in ConcreteSectionType, and
                    ' the two share one description.
                    W.ConcreteSectionType = Me.ConcSection_Type_Rectangular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.5
                    W.RecommendedInterface = 0.5
                    W.HasRCInterfaceOption = False
                ' Double H on a soldier pile wall gives the wall TYPE_I with UseDoubleChannel
                ' True. The soldier pile branch reads UseDoubleChannel only together with
                ' TYPE_UPN, so the wall comes back as 1.
                Case Me.TYPE_SP_DOUBLE_H_BEAM
                    If LangNumber = 1 Then
                        W.Describe = "Profili a doppio H con rinforzi"
                    Else
                        W.Describe = "Soldier pile wall with double H beams"
                    End If
                    W.WallType = Wall_TYPE_MP
                    W.PileType = Pile_TYPE_Double_Channel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = Me.IsDoubleHType
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                    W.RecommendedIterfaceRC = 0.8
                    ' HasRCInterfaceOption is False here, so ReturnInterfaceR always returns 0.5
                    ' and the 0.8 below is never read.
                    W.RecommendedInterface = 0.5
                    W.HasRCInterfaceOption = False
                Case Me.TYPE_SECANT_DOUBLE_H_BEAM
                    If LangNumber = 1 Then
                        W.Describe = "Pali secanti armati con 2 profili metallici"
                    Else
                        W.Describe = "Secant pile wall with double steel I beam"
                    End If
                    W.WallType = Wall_TYPE_PALI_SEC
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = Pile_TYPE_Beam
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = Me.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = Me.IsDoubleHType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.RecommendedIterfaceRC = 0.8
                    W.RecommendedInterface = 0.8
                    W.HasRCInterfaceOption = False
            End Select
        End Sub

        ''' <summary>
        ''' Applies this type's settings to wall W. Section sizes are read from W and are not taken
        ''' from the type. MyI supplies the ConvDX and ConvLD factors used for scaling below.
        ''' </summary>
        Public Sub PassSettingsToWall(ByRef W As MOD_Walls.Wall, ByRef MyI As MODprojectInfo.ProjectInformation)
            ' Copied first because the rescaling Select further down branches on W.WallType. The
            ' branch taken therefore follows this entry's type, not the family the wall belonged
            ' to before.
            W.WallType = Me.WallType
            W.PileType = Me.PileType
            ' UseReinforcement comes from IsReinforcedConcrete, not from UsesRebarMAT. The soil
            ' mix types set IsReinforcedConcrete but not UsesRebarMAT, so they reach the wall with
            ' UseReinforcement True and UsePlainConcrete True.
            W.UseReinforcement = Me.IsReinforcedConcrete
            W.UsePlainConcrete = Me.IsPlainConcrete
            W.HasReinforcedSecondaryPile = Me.HasSecondaryPile
            ' The flag is cleared first so that NoSteelBeam, and any SteelBeamType without a Case,
            ' leave it False. W.Beam.Type is not reset, so in those cases it keeps its previous
            ' value.
            W.UseDoubleChannel = False
            ' The switch reads only SteelBeamType, never UsesSteelBeam. The box sheet types have
            ' UsesSteelBeam False but SteelBeamType set to pipe, so they still set Beam.Type to
            ' TYPE_PIPE.
            Select Case Me.SteelBeamType
                Case Me.IsSteelBeamType
                    W.Beam.Type = MOD_BEAM.TYPE_I
                    W.UseDoubleChannel = False

                Case Me.IsSteelChannelType
                    ' Single and double channels share TYPE_UPN; only UseDoubleChannel separates
                    ' them, both here and in DetermineWallTypeClassInteger.
                    W.Beam.Type = MOD_BEAM.TYPE_UPN
                    W.UseDoubleChannel = False
                    W.Beam.Type = MOD_BEAM.TYPE_UPN

                Case Me.IsDoubleChannelType
                    W.Beam.Type = MOD_BEAM.TYPE_UPN
                    ' Setting the flag in this Case is what lets DetermineWallTypeClassInteger
                    ' return the double channel types 4, 12, 17 or 23 instead of the single
                    ' channel ones.
                    W.UseDoubleChannel = True
                    W.Beam.Type = MOD_BEAM.TYPE_UPN

                Case Me.IsSteelPipeType
                    ' Pipe is the only profile whose fill is checked on the way back, and only in
                    ' the soldier pile branch of DetermineWallTypeClassInteger. There
                    ' FillWConcrete separates 3 from 2.
                    W.Beam.Type = MOD_BEAM.TYPE_PIPE
                    W.UseDoubleChannel = False


                Case Me.IsHSSsteelBeamType
                    W.Beam.Type = MOD_BEAM.TYPE_HSS
                    W.UseDoubleChannel = False
                    W.Beam.Type = MOD_BEAM.TYPE_HSS

                Case Me.IsDoubleHType
                    W.Beam.Type = MOD_BEAM.TYPE_I
                    W.UseDoubleChannel = True
                Case Me.NoSteelBeam
            End Select

            ' The wall receives FillWithConcrete, not EnableFillWithConcrete.
            ' DetermineWallTypeClassInteger uses FillWConcrete to tell the filled soldier pile
            ' pipe (3) from the empty one (2).
            W.FillWConcrete = Me.FillWithConcrete


            ' Every section in Diaphragm gets the same shape code. When Diaphragm is Nothing the
            ' loop is skipped. The reinforced MP, secant and tangent branch and the DIAF branch
            ' below still read Diaphragm(0), so they need at least one section.
            If W.Diaphragm IsNot Nothing Then
                For idi = 0 To W.Diaphragm.GetUpperBound(0)
                    W.Diaphragm(idi).Type = Me.ConcreteSectionType
                Next
            End If


            ' Only MP, secant, tangent and DIAF walls have W.W or the first section changed here.
            ' SPTC, custom, combined sheet pile walls and the literal 7 branch are left as they
            ' are.
            Select Case W.WallType
                Case Wall_TYPE_MP, Wall_TYPE_PALI_SEC, Wall_TYPE_PALI_TANG
                ' W.W is taken from the first section only and rounded to 2 decimals. Example: H =
                ' 0.65 and ConvDX = 100 give W = 65. Without reinforcement, W.W keeps its earlier
                ' value.
                If W.UseReinforcement Then W.W = Math.Round(W.Diaphragm(0).H * MyI.ConvDX, 2)

                Case Wall_TYPE_DIAF
                    ' Unlike the soldier, secant and tangent Case, the width is recomputed here
                    ' whatever UseReinforcement holds. Only Diaphragm(0) has Tw adjusted and
                    ' Update_Section_PropertiesWall called; later sections are not recomputed
                    ' here, although the loop above changed their Type.
                    W.W = Math.Round(W.Diaphragm(0).H * MyI.ConvDX, 2)
                    ' The test reads this entry's ConcreteSectionType. After the loop above, that
                    ' value equals Diaphragm(0).Type, so either one would choose the same branch.
                    If Me.ConcreteSectionType = ConcSection_Type_T_beam Or Me.ConcreteSectionType = ConcSection_Type_Reversed_T_beam Then
                        ' For T and reversed T sections, Tw is capped at 0.9 × Bf. Example: Bf =
                        ' 1.0 and Tw = 1.2 give Tw = 0.9, while Tw = 0.5 stays 0.5. The cap comes
                        ' before Update_Section_PropertiesWall so that the properties are computed
                        ' with the capped value.
                        W.Diaphragm(0).Tw = System.Math.Min(W.Diaphragm(0).Bf * 0.9, W.Diaphragm(0).Tw)
                        W.Diaphragm(0).Update_Section_PropertiesWall(W.W, W.S, True, MyI)
                    Else
                        ' All other section shapes get Tw equal to Bf before the properties are
                        ' recomputed.
                        W.Diaphragm(0).Tw = W.Diaphragm(0).Bf
                        W.Diaphragm(0).Update_Section_PropertiesWall(W.W, W.S, True, MyI)
                    End If
                Case Wall_TYPE_SPTC

                Case Wall_TYPE_Custom

                Case 7

                Case Wall_TYPE_ComboSP

            End Select


            ' When ChannelOffset exceeds S scaled by ConvLD, it is reset to twice the Dfix of the
            ' first tieback in Project3D, rounded to RoundDX − 1 decimals. Example: Dfix = 0.35
            ' and RoundDX = 3 give 0.70. Project3D.Tiebacks must have an element 0 whenever this
            ' branch runs.
            If W.ChannelOffset > W.S * MyI.ConvLD Then
                W.ChannelOffset = Math.Round(MOD_3D_Project.Project3D.Tiebacks(0).Dfix * 2, MOD_3D_Project.Project3D.GeneralInfo.RoundDX - 1)
            End If


        End Sub

        ''' <summary>
        ''' Recognises a catalogue index from a wall's settings. A WallType with no Case here, such
        ''' as Wall_TYPE_ComboSP or Wall_TYPE_BoxSheet, and the Case 7 branch leave the result
        ''' unassigned. The function then returns the Integer default 0, which is
        ''' TYPE_SP_ReinforcedConcrete.
        ''' </summary>
        Public Function DetermineWallTypeClassInteger(ByRef MyW As MOD_Walls.Wall) As Integer
            ' A type whose wall settings match another type's comes back as that other type: 40 as
            ' 0, 36 and 43 as 1, 34 as 8, 35, 37 and 44 as 9, 38 as 15, and 47 as 21. Only a type
            ' that reaches the wall with settings no other type shares keeps its number through
            ' PassSettingsToWall followed by this function.
            Select Case MyW.WallType
                Case Wall_TYPE_MP
                    ' The literals 0 to 6 in this branch equal the TYPE_SP_* constants, so
                    ' renumbering those constants means changing them here too. Reinforcement is
                    ' tested before the beam profile, so a wall with UseReinforcement True and
                    ' UsePlainConcrete False is recognised as 0 whatever Beam.Type holds. The same
                    ' order applies in the secant and tangent branches.
                    If MyW.UseReinforcement AndAlso (MyW.UsePlainConcrete = False) Then
                        DetermineWallTypeClassInteger = 0
                    ElseIf MyW.UseReinforcement AndAlso (MyW.UsePlainConcrete = True) Then
                        ' The second test catches the soil mix pair. A wall with UseReinforcement
                        ' False and UsePlainConcrete True passes neither of the first two tests
                        ' and goes on to the profile tests, where UsePlainConcrete is no longer
                        ' read.
                        DetermineWallTypeClassInteger = 6
                    ElseIf Not MyW.UseReinforcement AndAlso (MyW.Beam.Type = MOD_BEAM.TYPE_PIPE) Then
                        If MyW.FillWConcrete Then
                            DetermineWallTypeClassInteger = 3
                        Else
                            DetermineWallTypeClassInteger = 2
                        End If
                    ElseIf Not MyW.UseReinforcement AndAlso (MyW.Beam.Type = MOD_BEAM.TYPE_UPN) AndAlso Not MyW.UseDoubleChannel Then
                        DetermineWallTypeClassInteger = 5
                    ElseIf Not MyW.UseReinforcement AndAlso (MyW.Beam.Type = MOD_BEAM.TYPE_UPN) AndAlso MyW.UseDoubleChannel Then
                        DetermineWallTypeClassInteger = 4
                    Else
                        DetermineWallTypeClassInteger = 1
                    End If
                Case Wall_TYPE_SP
                    ' Every Wall_TYPE_SP wall maps to 7 without any further checks.
                    DetermineWallTypeClassInteger = 7
                ' The literals 8 and 9 equal TYPE_Secant_RC and TYPE_Secant_Hbeam, as the trailing
                ' remarks show; the other results in this branch use the named constants.
                ' Renumbering those two constants means changing these literals as well.
                Case Wall_TYPE_PALI_SEC
                    If MyW.UseReinforcement AndAlso (MyW.UsePlainConcrete = False) Then
                        DetermineWallTypeClassInteger = 8 ' Me.TYPE_Secant_RC
                    ElseIf MyW.UseReinforcement AndAlso (MyW.UsePlainConcrete = True) Then
                        DetermineWallTypeClassInteger = Me.TYPE_Secant_SoilMix
                    ElseIf Not MyW.UseReinforcement AndAlso (MyW.Beam.Type = MOD_BEAM.TYPE_PIPE) Then
                        DetermineWallTypeClassInteger = Me.TYPE_Secant_Pipe
                    ElseIf Not MyW.UseReinforcement AndAlso (MyW.Beam.Type = MOD_BEAM.TYPE_UPN) AndAlso Not MyW.UseDoubleChannel Then
                        DetermineWallTypeClassInteger = Me.TYPE_Secant_SingleChannel
                    ElseIf Not MyW.UseReinforcement AndAlso (MyW.Beam.Type = MOD_BEAM.TYPE_UPN) AndAlso MyW.UseDoubleChannel Then
                        DetermineWallTypeClassInteger = Me.TYPE_Secant_DoubleChannel
                    Else
                        DetermineWallTypeClassInteger = 9 'Me.TYPE_Secant_Hbeam
                    End If
                Case Wall_TYPE_PALI_TANG
                    If MyW.UseReinforcement AndAlso (MyW.UsePlainConcrete = False) Then
                        DetermineWallTypeClassInteger = Me.TYPE_Tangent_RC
                    ElseIf MyW.UseReinforcement AndAlso (MyW.UsePlainConcrete = True) Then
                        DetermineWallTypeClassInteger = Me.TYPE_Tangent_SoilMix
                    ElseIf Not MyW.UseReinforcement AndAlso (MyW.Beam.Type = MOD_BEAM.TYPE_PIPE) Then
                        DetermineWallTypeClassInteger = Me.TYPE_Tangent_PipesConcrete
                    ElseIf Not MyW.UseReinforcement AndAlso (MyW.Beam.Type = MOD_BEAM.TYPE_UPN) AndAlso Not MyW.UseDoubleChannel Then
                        DetermineWallTypeClassInteger = Me.TYPE_Tangent_SingleChannel
                    ElseIf Not MyW.UseReinforcement AndAlso (MyW.Beam.Type = MOD_BEAM.TYPE_UPN) AndAlso MyW.UseDoubleChannel Then
                        DetermineWallTypeClassInteger = Me.TYPE_Tangent_DoubleChannels
                    Else
                        DetermineWallTypeClassInteger = Me.TYPE_Tangent_Hbeam
                    End If
                Case Wall_TYPE_DIAF
                    ' Every Wall_TYPE_DIAF wall maps to TYPE_Diaphragm_RECT, so the T and reversed
                    ' T diaphragms are not told apart here.
                    DetermineWallTypeClassInteger = Me.TYPE_Diaphragm_RECT
                Case Wall_TYPE_SPTC
                    ' SPTC walls are not checked for reinforcement or fill; the profile alone
                    ' decides. A pipe maps to TYPE_SPTC_PIPES whatever FillWConcrete holds.
                    If MyW.Beam.Type = MOD_BEAM.TYPE_PIPE Then
                        DetermineWallTypeClassInteger = Me.TYPE_SPTC_PIPES
                    ElseIf (MyW.Beam.Type = MOD_BEAM.TYPE_UPN) AndAlso Not MyW.UseDoubleChannel Then
                        DetermineWallTypeClassInteger = Me.TYPE_SPTC_SingleChannels
                    ElseIf (MyW.Beam.Type = MOD_BEAM.TYPE_UPN) AndAlso MyW.UseDoubleChannel Then
                        DetermineWallTypeClassInteger = Me.TYPE_SPTC_DoubleChannels
                    Else
                        DetermineWallTypeClassInteger = Me.TYPE_SPTC_Hbeam
                    End If
                ' Custom walls come back as 25 whatever their flags or profile.
                Case Wall_TYPE_Custom
                    DetermineWallTypeClassInteger = Me.TYPE_Custom
                Case 7

            End Select


        End Function

        Public Function IsSteelBeam() As Boolean
            If Me.SteelBeamType = WallTypeClass.IsSteelBeamType Or Me.SteelBeamType = WallTypeClass.IsDoubleHType Then
                IsSteelBeam = True
            Else
                IsSteelBeam = False
            End If

        End Function
        ''' <summary>
        ''' True for the pipe code only. Because SteelBeamType alone decides, it also returns True
        ''' for the box sheet types 31 and 32, whose UsesSteelBeam is False.
        ''' </summary>
        Public Function IsSteelPipe() As Boolean
            If Me.SteelBeamType = WallTypeClass.IsSteelPipeType Then
                IsSteelPipe = True
            Else
                IsSteelPipe = False
            End If

        End Function
        ''' <summary>
        ''' Returns True for both single and double channels, so use IsDoubleSteelChannel when the
        ''' two must be told apart.
        ''' </summary>
        Public Function IsSteelChannel() As Boolean
            If Me.SteelBeamType = WallTypeClass.IsSteelChannelType Or Me.SteelBeamType = WallTypeClass.IsDoubleChannelType Then
                IsSteelChannel = True
            Else
                IsSteelChannel = False
            End If

        End Function
        ''' <summary>
        ''' True only for types 4, 12, 17 and 23. Double H entries return False here, even though
        ''' PassSettingsToWall gives their walls UseDoubleChannel True.
        ''' </summary>
        Public Function IsDoubleSteelChannel() As Boolean
            If Me.SteelBeamType = WallTypeClass.IsDoubleChannelType Then
                IsDoubleSteelChannel = True
            Else
                IsDoubleSteelChannel = False
            End If

        End Function
        ''' <summary>
        ''' True only for types 36, 37 and 38.
        ''' </summary>
        Public Function IsHSSsteelBeam() As Boolean
            If Me.SteelBeamType = WallTypeClass.IsHSSsteelBeamType Then
                IsHSSsteelBeam = True
            Else
                IsHSSsteelBeam = False
            End If

        End Function


        ''' <summary>
        ''' Without the option, it returns RecommendedInterface and never uses the three arguments.
        ''' With the option, both sizes are rounded to iROUND decimals before they are compared.
        ''' Example with iROUND = 2: diameter 0.60 against beam 0.30 gives RecommendedIterfaceRC,
        ''' 0.8 for types 1, 2 and 36, while 0.304 against 0.30 rounds to equal and gives
        ''' RecommendedInterface, 0.66. The ByRef parameters are only read. Math.Round throws
        ''' ArgumentOutOfRangeException for an iROUND outside 0 to 15, but only when the option is
        ''' on.
        ''' </summary>
        Public Function ReturnInterfaceR(ByRef DiamWallDX As Double, ByRef BeamsizeDX As Double, ByRef iROUND As Integer) As Double
            If Not Me.HasRCInterfaceOption Then
                ReturnInterfaceR = Me.RecommendedInterface
            ElseIf Math.Round(DiamWallDX, iROUND) > Math.Round(BeamsizeDX, iROUND) Then 'if concrete diameter is bigger than steel beam
                ReturnInterfaceR = Me.RecommendedIterfaceRC
            Else
                ReturnInterfaceR = Me.RecommendedInterface
            End If
        End Function

        ''' <summary>
        ''' Returns the constant's name for an index, or "Unknown Type" for any other value. Cases
        ''' match by value, so 46 and 47 can sit out of numeric order. A new type constant needs its
        ''' own line here.
        ''' </summary>
        Public Shared Function GetTypeDescription(ByVal MyType As Integer) As String
            ' Shared, so it needs no instance. It returns the constant's identifier as text, not
            ' the entry's language-dependent Describe. Negative values, and any value above 48,
            ' give "Unknown Type".
            Select Case MyType
                Case 0 : Return "TYPE_SP_ReinforcedConcrete"
                Case 1 : Return "TYPE_SP_SteelBeam_H"
                Case 2 : Return "TYPE_SP_SteelPipe_Empty"
                Case 3 : Return "TYPE_SP_SteelPile_Concrete"
                Case 4 : Return "TYPE_SP_SteelDoubleChannel"
                Case 5 : Return "TYPE_SP_SteelSingleChannel"
                Case 6 : Return "TYPE_SP_SoilMix"
                Case 7 : Return "TYPE_SheetPile"
                Case 8 : Return "TYPE_Secant_RC"
                Case 9 : Return "TYPE_Secant_Hbeam"
                Case 10 : Return "TYPE_Secant_Pipe"
                Case 11 : Return "TYPE_Secant_SoilMix"
                Case 12 : Return "TYPE_Secant_DoubleChannel"
                Case 13 : Return "TYPE_Secant_SingleChannel"
                Case 14 : Return "TYPE_Tangent_RC"
                Case 15 : Return "TYPE_Tangent_Hbeam"
                Case 16 : Return "TYPE_Tangent_PipesConcrete"
                Case 17 : Return "TYPE_Tangent_DoubleChannels"
                Case 18 : Return "TYPE_Tangent_SoilMix"
                Case 19 : Return "TYPE_Tangent_SingleChannel"
                Case 20 : Return "TYPE_Diaphragm_RECT"
                Case 21 : Return "TYPE_SPTC_Hbeam"
                Case 22 : Return "TYPE_SPTC_PIPES"
                Case 23 : Return "TYPE_SPTC_DoubleChannels"
                Case 24 : Return "TYPE_SPTC_SingleChannels"
                Case 47 : Return "TYPE_SPTC_DoubleBeams"
                Case 25 : Return "TYPE_Custom"
                Case 26 : Return "TYPE_Combined_SheetPile_SingleH"
                Case 27 : Return "TYPE_Combined_SheetPile_DoubleH"
                Case 28 : Return "TYPE_Combined_SheetPile_Pipes"
                Case 46 : Return "TYPE_Combined_SheetPile_PipeFilledConcrete"
                Case 29 : Return "TYPE_Diaphragm_Tsection"
                Case 30 : Return "TYPE_Diaphragm_TsectionInverted"
                Case 31 : Return "TYPE_SheetPiles_BoxZ"
                Case 32 : Return "TYPE_SheetPiles_DoubleBoxU"
                Case 33 : Return "TYPE_SP_TimberPile"
                Case 34 : Return "TYPE_Secant_RC_Reinforced2nd"
                Case 35 : Return "TYPE_Secant_Hbeam_Reinforced2nd"
                Case 36 : Return "TYPE_SP_HS"
                Case 37 : Return "TYPE_SECANT_HS"
                Case 38 : Return "TYPE_TANGENT_HS"
                Case 39 : Return "Type_SheetTimber"
                Case 40 : Return "TYPE_SP_RECT"
                Case 41 : Return "TYPE_SheetVinyl"
                Case 42 : Return "TYPE_SP_TimberRect"
                Case 43 : Return "TYPE_SP_DOUBLE_H_BEAM"
                Case 44 : Return "TYPE_SECANT_DOUBLE_H_BEAM"
                Case 45 : Return "TYPE_CORRUGATED_SHEET"
                Case 48 : Return "TYPE_STEELPLATE"
                Case Else : Return "Unknown Type"
            End Select
        End Function

        ''' <summary>
        ''' These numbers are also the slot indexes in WallTypeClasses and the ImageIndex of each
        ''' entry. DetermineWallTypeClassInteger returns them, partly as literals. Numbering is not
        ''' grouped by family: 46, 47 and 48 belong to the combined, SPTC and steel plate groups.
        ''' </summary>
        Public Const TYPE_SP_ReinforcedConcrete As Integer = 0
        Public Const TYPE_SP_SteelBeam_H As Integer = 1
        Public Const TYPE_SP_SteelPipe_Empty As Integer = 2
        Public Const TYPE_SP_SteelPile_Concrete As Integer = 3
        Public Const TYPE_SP_SteelDoubleChannel As Integer = 4
        Public Const TYPE_SP_SteelSingleChannel As Integer = 5
        Public Const TYPE_SP_SoilMix As Integer = 6


        ''' <summary>
        ''' DetermineWallTypeClassInteger returns the literal 7 for every Wall_TYPE_SP wall. The
        ''' Case 7 that appears in both Select blocks on W.WallType compares a Wall_TYPE_ value
        ''' against 7, not against this constant.
        ''' </summary>
        Public Const TYPE_SheetPile As Integer = 7
        Public Const TYPE_Secant_RC As Integer = 8
        Public Const TYPE_Secant_Hbeam As Integer = 9
        Public Const TYPE_Secant_Pipe As Integer = 10
        Public Const TYPE_Secant_SoilMix As Integer = 11
        Public Const TYPE_Secant_DoubleChannel As Integer = 12
        Public Const TYPE_Secant_SingleChannel As Integer = 13

        Public Const TYPE_Tangent_RC As Integer = 14
        Public Const TYPE_Tangent_Hbeam As Integer = 15
        Public Const TYPE_Tangent_PipesConcrete As Integer = 16
        Public Const TYPE_Tangent_DoubleChannels As Integer = 17
        Public Const TYPE_Tangent_SoilMix As Integer = 18
        Public Const TYPE_Tangent_SingleChannel As Integer = 19

        Public Const TYPE_Diaphragm_RECT As Integer = 20

        Public Const TYPE_SPTC_Hbeam As Integer = 21
        Public Const TYPE_SPTC_PIPES As Integer = 22
        Public Const TYPE_SPTC_DoubleChannels As Integer = 23
        Public Const TYPE_SPTC_SingleChannels As Integer = 24
        Public Const TYPE_SPTC_DoubleBeams As Integer = 47
        Public Const TYPE_Custom As Integer = 25

        Public Const TYPE_Combined_SheetPile_SingleH As Integer = 26
        Public Const TYPE_Combined_SheetPile_DoubleH As Integer = 27
        Public Const TYPE_Combined_SheetPile_Pipes As Integer = 28
        Public Const TYPE_Combined_SheetPile_PipeFilledConcrete As Integer = 46

        Public Const TYPE_Diaphragm_Tsection As Integer = 29
        Public Const TYPE_Diaphragm_TsectionInverted As Integer = 30

        Public Const TYPE_SheetPiles_BoxZ As Integer = 31
        Public Const TYPE_SheetPiles_DoubleBoxU As Integer = 32

        Public Const TYPE_SP_TimberPile As Integer = 33
        Public Const TYPE_Secant_RC_Reinforced2nd As Integer = 34
        Public Const TYPE_Secant_Hbeam_Reinforced2nd As Integer = 35
        Public Const TYPE_SP_HS As Integer = 36
        Public Const TYPE_SECANT_HS As Integer = 37
        Public Const TYPE_TANGENT_HS As Integer = 38
        Public Const Type_SheetTimber As Integer = 39


        Public Const TYPE_SP_RECT As Integer = 40
        Public Const TYPE_SheetVinyl As Integer = 41
        Public Const TYPE_SP_TimberRect As Integer = 42

        Public Const TYPE_SP_DOUBLE_H_BEAM As Integer = 43
        Public Const TYPE_SECANT_DOUBLE_H_BEAM As Integer = 44

        Public Const TYPE_CORRUGATED_SHEET As Integer = 45
        Public Const TYPE_STEELPLATE As Integer = 48

        ''' <summary>
        ''' The values are not sequential in the listed order; Circular is 4. PassSettingsToWall
        ''' copies the chosen value into each Diaphragm(i).Type.
        ''' </summary>
        Public Const ConcSection_Type_Rectangular As Integer = 0
        Public Const ConcSection_Type_T_beam As Integer = 1
        Public Const ConcSection_Type_Reversed_T_beam As Integer = 2
        ''' <summary>
        ''' No Case of SetWallType selects G_beam (6), Reversed_G_beam (3) or Custom (5). The
        ''' catalogue entries use only Rectangular, T_beam, Reversed_T_beam and Circular.
        ''' </summary>
        Public Const ConcSection_Type_G_beam As Integer = 6
        Public Const ConcSection_Type_Circular As Integer = 4
        Public Const ConcSection_Type_Custom As Integer = 5
        Public Const ConcSection_Type_Reversed_G_beam As Integer = 3

    End Class
End Module
