''' <summary>
''' Builds and queries a table of steel design codes. The integer constants give each code its slot.
''' Set_SteelDesign_Codes fills one Steel_Code record per slot with factors, partial factors and
''' flags, and a closing loop then stamps each slot's Index and sets the minimum-BetaT rule from
''' IsEC3code. CheckMinSteelCodeBeta later reads one record and, only when its UsesMinBetaT is set,
''' raises low BetaT values to BetaTmin, logs each raise in a per-element text array and replaces
''' zero BETAX/BETAY values with 0.005. UseSteelWorld is a separate lookup from a code index to a
''' short code string and a Boolean. Records must be filled before they are read, because unfilled
''' fields hold only their default values.
''' </summary>
Module MOD_SteelCodes
    ''' <summary>
    ''' Each constant is both a slot in the Steel_Code table and a value UseSteelWorld can switch
    ''' on; slots 7 to 11 have no constant here, and Set_SteelDesign_Codes writes nothing to them
    ''' except in its closing loop.
    ''' </summary>
    Public Const STEELCODE_ASD As Integer = 0
    Public Const STEELCODE_LRFD2ND As Integer = 1
    Public Const STEELCODE_LRFD3RD As Integer = 2
    Public Const STEELCODE_AASHTO2000_SERVICE As Integer = 3
    Public Const STEELCODE_AASHTO2000_STRENGTH As Integer = 4
    Public Const STEELCODE_EC3_CEN As Integer = 5
    Public Const STEELCODE_LRFD13th As Integer = 6

    'NATIONAL ANNEXES:
    Public Const STEELCODE_EC3_ITALY_NTC As Integer = 12
    ''' <summary>
    ''' Slots 12 to 23 are filled with IsEC3code = True, so the closing loop of
    ''' Set_SteelDesign_Codes gives each of them UsesMinBetaT = True.
    ''' </summary>
    Public Const STEELCODE_EC3_BULGARIA_NTC As Integer = 13
    Public Const STEELCODE_EC3_SLOVENIA As Integer = 14
    Public Const STEELCODE_EC3_UK As Integer = 15
    Public Const STEELCODE_EC3_NORWAY As Integer = 16
    Public Const STEELCODE_EC3_SWEDEN As Integer = 17
    Public Const STEELCODE_EC3_FINLAND As Integer = 18
    Public Const STEELCODE_EC3_DENMARK As Integer = 19
    Public Const STEELCODE_EC3_PORTUGAL As Integer = 20
    Public Const STEELCODE_EC3_GERMANY_DIN As Integer = 21
    Public Const STEELCODE_EC3_SINGAPORE As Integer = 22
    Public Const STEELCODE_EC3_GREECE As Integer = 23


    ''' <summary>
    ''' The _ALL entries from here on are filled as allowable entries, with IsService True, IsLRFD
    ''' False and load factors of 1.0.
    ''' </summary>
    Public Const STEELCODE_AISC_360_10 As Integer = 24
    Public Const STEELCODE_AISC_360_10_ALL As Integer = 25
    Public Const STEELCODE_BS5950 As Integer = 26
    Public Const STEELCODE_AS4100 As Integer = 27
    Public Const STEELCODE_CN As Integer = 28

    Public Const STEELCODE_AISC_360_16 As Integer = 29
    Public Const STEELCODE_AISC_360_16_ALL As Integer = 30
    Public Const STEELCODE_AASHTO_9TH As Integer = 31
    Public Const STEELCODE_HONGKONG_2021 As Integer = 32
    Public Const STEELCODE_CSA_16_2019 As Integer = 33
    Public Const STEELCODE_IS800_2007 As Integer = 34
    Public Const STEELCODE_AREMA_2021_ALLOWABLE As Integer = 35

    Public Const STEELCODE_AISC_360_22 As Integer = 36
    ''' <summary>
    ''' This is the highest slot: the array bound below and the closing loop of
    ''' Set_SteelDesign_Codes both end at it, so adding a code means a new constant, a larger array
    ''' bound and a loop that reaches the new slot.
    ''' </summary>
    Public Const STEELCODE_AISC_360_22_ALL As Integer = 37
    ''' <summary>
    ''' Module-wide table sized to match the constants; because it holds structures,
    ''' SteelCodes(i).Field changes the stored element in place, while assigning an element to a
    ''' variable copies it.
    ''' </summary>
    Public SteelCodes(0 To 37) As Steel_Code

    ''' <summary>
    ''' One code's record. In every entry Set_SteelDesign_Codes fills, IsService and IsLRFD are
    ''' opposites. GammaM0 to GammaM2, InteractionMethod and the EC3_ fields are set only in the
    ''' EC3-style blocks, so elsewhere they keep their default of 0.
    ''' </summary>
    Public Structure Steel_Code
        Dim Name As String
        Dim IsService As Boolean
        Dim IsLRFD As Boolean
        Dim Ra, RbX As Double
        Dim RbY As Double
        Dim Rv As Double
        Dim Rtb As Double
        Dim RtbFULT As Double
        ''' <summary>
        ''' Written by the closing loop of Set_SteelDesign_Codes, so a record copied out of the
        ''' array still carries its own slot number.
        ''' </summary>
        Dim Index As Integer
        Dim LF_DL As Double
        Dim LF_LL As Double
        ''' <summary>
        ''' A value set inside a code block does not last: the closing loop of Set_SteelDesign_Codes
        ''' overwrites it with IsEC3code. CheckMinSteelCodeBeta does nothing unless this is True.
        ''' </summary>
        Dim UsesMinBetaT As Boolean
        ''' <summary>
        ''' Set to 0.5 in every slot, including those no block fills; it is the floor
        ''' CheckMinSteelCodeBeta raises BetaT values to.
        ''' </summary>
        Dim BetaTmin As Double
        ''' <summary>
        ''' Filled only for slots 1 to 4, with the same strings UseSteelWorld returns for those
        ''' slots.
        ''' </summary>
        Dim SteelWorldDES As String
        Dim SteelWorldDESsheet As String
        ''' <summary>
        ''' Never set True by Set_SteelDesign_Codes, and independent of the Boolean the
        ''' UseSteelWorld function returns.
        ''' </summary>
        Dim UsesSteelWorld As Boolean
        ''' <summary>
        ''' True only for the slot 12 entry.
        ''' </summary>
        Dim UseCustomGammaForSTLW As Boolean
        Dim GammaM0, GammaM1, GammaM2 As Double
        ''' <summary>
        ''' Set to 0, 1 or 2: 1 for the Sweden and Greece entries; 0 for the CEN, BS, AS/NZS, CN and
        ''' HK entries; 2 for the other annex entries and IS800.
        ''' </summary>
        Dim InteractionMethod As Integer
        ''' <summary>
        ''' True for CEN, slots 12 to 23 and CN. Because the closing loop derives UsesMinBetaT from
        ''' this flag, the BS, AS/NZS, HK and IS800 entries end with UsesMinBetaT False even though
        ''' their blocks set it True.
        ''' </summary>
        Dim IsEC3code As Boolean
        Dim EC3_LamdaLT0, EC3_Beta As Double

        ''' <summary>
        ''' Set only by the CN entry, which also creates the profile and configures it through its
        ''' own SetCNprofile; every other entry keeps the field's default.
        ''' </summary>
        Dim HasAllowableTiebackProfile As Boolean
        Dim TiebackAllTensionProfile As Steel_AllowableTensionProfile

        ''' <summary>
        ''' True only for the AISC 360-22 ALL. entry (slot 37), not for the LRFD 360-22 entry in
        ''' slot 36.
        ''' </summary>
        Dim HasCompositeCheck As Boolean
    End Structure
    ''' <summary>
    ''' Fills MyC in place, block by block, with each code's values. MyC needs an upper bound of at
    ''' least 37, because slot 37 is written directly and the closing loop runs to it. Fields a
    ''' block does not set keep whatever MyC already held, so on a fresh array they stay zero, False
    ''' or Nothing.
    ''' </summary>
    Sub Set_SteelDesign_Codes(ByRef MyC() As Steel_Code)
        Dim I As Integer

        I = MyC.GetUpperBound(0)

        ' Slots 0 to 4 are addressed by literal index; the literals equal STEELCODE_ASD through
        ' STEELCODE_AASHTO2000_STRENGTH.
        MyC(0).Name = "ASD 1989"
        MyC(0).IsService = True
        MyC(0).IsLRFD = False
        MyC(0).Ra = 0.6
        MyC(0).RbX = 0.66
        MyC(0).RbY = 0.66
        MyC(0).Rv = 0.4
        MyC(0).LF_DL = 1.0#
        MyC(0).LF_LL = 1.0#
        MyC(0).UsesMinBetaT = False
        MyC(0).BetaTmin = 0.5
        ' Slot 0 sets no SteelWorld strings, so on a fresh array they stay Nothing.
        MyC(0).Rtb = 0.6
        MyC(0).RtbFULT = 0.6


        MyC(1).Name = "LRFD 2nd Edition 1997"
        MyC(1).IsService = False
        MyC(1).IsLRFD = True
        MyC(1).Ra = 0.85
        MyC(1).RbX = 0.9
        MyC(1).RbY = 0.9
        MyC(1).Rv = 0.6
        ' LF_DL 1.4 and LF_LL 1.7 are shared by slots 1, 2 and 4; slots 6, 24, 29, 33 and 36 use
        ' 1.2 and 1.6 instead.
        MyC(1).LF_DL = 1.4
        MyC(1).LF_LL = 1.7
        MyC(1).UsesMinBetaT = False
        MyC(1).BetaTmin = 0.5
        MyC(1).Rtb = 0.9
        MyC(1).RtbFULT = 0.8
        MyC(1).UsesSteelWorld = False
        MyC(1).SteelWorldDES = "LRFD2"
        MyC(1).SteelWorldDESsheet = "LRFD2"

        MyC(2).Name = "LRFD 3rd Edition 2003"
        MyC(2).IsService = False
        MyC(2).IsLRFD = True
        MyC(2).Ra = 0.85
        MyC(2).RbX = 0.9
        MyC(2).RbY = 0.9
        MyC(2).Rv = 0.6
        MyC(2).LF_DL = 1.4
        MyC(2).LF_LL = 1.7
        MyC(2).UsesMinBetaT = False
        MyC(2).BetaTmin = 0.5
        MyC(2).Rtb = 0.9
        MyC(2).RtbFULT = 0.8
        MyC(2).UsesSteelWorld = False
        MyC(2).SteelWorldDES = "LRFD3"
        MyC(2).SteelWorldDESsheet = "LRFD3"

        MyC(3).Name = "AASHTO 2000 SERVICE DESIGN"
        MyC(3).IsService = True
        MyC(3).IsLRFD = False
        MyC(3).Ra = 0.55
        MyC(3).RbX = 0.55
        MyC(3).RbY = 0.55
        MyC(3).Rv = 0.45
        MyC(3).LF_DL = 1.0#
        MyC(3).LF_LL = 1.0#
        MyC(3).UsesMinBetaT = False
        MyC(3).BetaTmin = 0.5
        MyC(3).Rtb = 0.55
        MyC(3).RtbFULT = 0.8
        MyC(3).UsesSteelWorld = False
        MyC(3).SteelWorldDES = "AASHTO2000_ALL"
        MyC(3).SteelWorldDESsheet = "AASHTO2000_ALL"

        MyC(4).Name = "AASHTO 2000 STRENGTH DESIGN"
        MyC(4).IsService = False
        MyC(4).IsLRFD = True
        MyC(4).Ra = 0.85
        ' RbX and RbY are 1.0 here, against 0.9 in the LRFD entries in slots 1 and 2.
        MyC(4).RbX = 1.0#
        MyC(4).RbY = 1.0#
        MyC(4).Rv = 0.6
        MyC(4).LF_DL = 1.4
        MyC(4).LF_LL = 1.7
        MyC(4).UsesMinBetaT = False
        MyC(4).BetaTmin = 0.5
        MyC(4).Rtb = 0.9
        MyC(4).RtbFULT = 0.8
        MyC(4).UsesSteelWorld = False
        MyC(4).SteelWorldDES = "AASHTO2000_LRFD"
        MyC(4).SteelWorldDESsheet = "AASHTO2000_LRFD"
        MyC(4).LF_DL = 1.4
        MyC(4).LF_LL = 1.7
        MyC(4).UsesMinBetaT = False
        MyC(4).BetaTmin = 0.5
        MyC(4).Rtb = 0.9
        MyC(4).RtbFULT = 0.8
        MyC(4).UsesSteelWorld = False
        MyC(4).SteelWorldDES = "AASHTO2000_LRFD"
        MyC(4).SteelWorldDESsheet = "AASHTO2000_LRFD"


        I = STEELCODE_LRFD13th
        MyC(I).Name = "LRFD 13th Edition 2005"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.9
        MyC(I).RbX = 0.9
        MyC(I).RbY = 0.9
        MyC(I).Rv = 0.6
        MyC(I).LF_DL = 1.2
        MyC(I).LF_LL = 1.6
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.9
        MyC(I).RtbFULT = 0.8

        ' EC3-style entries use load factors of 1.0 and carry partial factors GammaM0, GammaM1 and
        ' GammaM2 instead.
        I = STEELCODE_EC3_CEN
        MyC(I).Name = "EC3 2005-CEN"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.25
        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 0
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#
        ' Rounded to five places: 1/1.15 = 0.869565..., which is stored as 0.86957. RtbFULT then
        ' takes that same rounded value.
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb

        I = STEELCODE_EC3_ITALY_NTC
        MyC(I).Name = "NTC 2008"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        ' Only this entry turns on UseCustomGammaForSTLW, and its GammaM0 and GammaM1 are both
        ' 1.05.
        MyC(I).UseCustomGammaForSTLW = True

        MyC(I).GammaM0 = 1.05
        MyC(I).GammaM1 = 1.05
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_BULGARIA_NTC
        MyC(I).Name = "EC3 2005-Bulgaria"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.05
        MyC(I).GammaM1 = 1.05
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_SLOVENIA
        MyC(I).Name = "EC3 2005-Slovenia"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_UK
        MyC(I).Name = "EC3 2005-UK"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.1
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_NORWAY
        MyC(I).Name = "EC3 2005-Norway"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_SWEDEN
        MyC(I).Name = "EC3 2005-Sweden"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 1
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_FINLAND
        MyC(I).Name = "EC3 2005-Finland"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_DENMARK
        MyC(I).Name = "EC3 2005-Denmark"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        ' Here the partial factors rise from M0 to M2 (1.1, 1.2, 1.3), unlike most annex entries,
        ' where M0 and M1 are equal.
        MyC(I).GammaM0 = 1.1
        MyC(I).GammaM1 = 1.2
        MyC(I).GammaM2 = 1.3
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_PORTUGAL
        MyC(I).Name = "EC3 2005-Portugal"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_GERMANY_DIN
        MyC(I).Name = "EC3 2005-Germany DIN"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.1
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#


        I = STEELCODE_EC3_SINGAPORE
        MyC(I).Name = "EC3 2005-Singapore"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.1
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_EC3_GREECE
        MyC(I).Name = "EC3 2005-Greece"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.25
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 1
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75


        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#


        I = STEELCODE_AISC_360_10
        MyC(I).Name = "ANSI/AISC 360-10"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.9
        MyC(I).RbX = 0.9
        MyC(I).RbY = 0.9
        MyC(I).Rv = 0.6
        MyC(I).LF_DL = 1.2
        MyC(I).LF_LL = 1.6
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.9
        MyC(I).RtbFULT = 0.8

        I = STEELCODE_AISC_360_10_ALL
        MyC(I).Name = "AISC 360-10 ALL."
        MyC(I).IsService = True
        MyC(I).IsLRFD = False
        ' The allowable entries store 1/1.67 = 0.598802...; Rv multiplies that by 0.6, giving
        ' about 0.359281.
        MyC(I).Ra = 1 / 1.67
        MyC(I).RbX = 1 / 1.67
        MyC(I).RbY = 1 / 1.67
        MyC(I).Rv = 1 / 1.67 * 0.6

        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.9
        MyC(I).RtbFULT = 0.8


        I = STEELCODE_BS5950
        MyC(I).Name = "BS 5950-1:2000"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.0#
        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).IsEC3code = False
        MyC(I).InteractionMethod = 0
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75

        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb


        I = STEELCODE_AS4100
        MyC(I).Name = "AS/NZS 4100"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 0.9
        MyC(I).RbY = 0.9
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.0#
        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).IsEC3code = False
        MyC(I).InteractionMethod = 0
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75

        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb

        I = STEELCODE_CN
        MyC(I).Name = "CN (China)"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.25
        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).IsEC3code = True
        MyC(I).InteractionMethod = 0
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75

        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#
        ' CN uses fixed values, Rtb 0.71 and RtbFULT 1.0, rather than the rounded 1/1.15 used by
        ' the EC3 family.
        MyC(I).Rtb = 0.71
        MyC(I).RtbFULT = 1.0

        MyC(I).HasAllowableTiebackProfile = True
        ' The profile must be created before SetCNprofile is called on it, so this order of the
        ' two steps matters.
        MyC(I).TiebackAllTensionProfile = New Steel_AllowableTensionProfile
        MyC(I).TiebackAllTensionProfile.SetCNprofile()

        I = STEELCODE_AISC_360_16
        MyC(I).Name = "ANSI/AISC 360-16"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.9
        MyC(I).RbX = 0.9
        MyC(I).RbY = 0.9
        MyC(I).Rv = 0.6
        MyC(I).LF_DL = 1.2
        MyC(I).LF_LL = 1.6
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.9
        MyC(I).RtbFULT = 0.8

        I = STEELCODE_AISC_360_16_ALL
        MyC(I).Name = "AISC 360-16 ALL."
        MyC(I).IsService = True
        MyC(I).IsLRFD = False
        MyC(I).Ra = 1 / 1.67
        MyC(I).RbX = 1 / 1.67
        MyC(I).RbY = 1 / 1.67
        MyC(I).Rv = 1 / 1.67 * 0.6

        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.9
        MyC(I).RtbFULT = 0.8

        I = STEELCODE_AASHTO_9TH
        MyC(I).Name = "AASHTO 9TH LRFD"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.95
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        ' Rv is 1 here, compared with 0.6 in most LRFD-style entries.
        MyC(I).Rv = 1
        MyC(I).LF_DL = 1.35
        MyC(I).LF_LL = 1.75
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.95
        MyC(I).RtbFULT = 0.8


        I = STEELCODE_HONGKONG_2021
        MyC(I).Name = "HK 2021"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.85
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.0#
        MyC(I).GammaM1 = 1.0#
        MyC(I).GammaM2 = 1.2
        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).IsEC3code = False
        MyC(I).InteractionMethod = 0
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75

        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb

        I = STEELCODE_CSA_16_2019
        MyC(I).Name = "CSA S16-19"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.9
        MyC(I).RbX = 0.9
        MyC(I).RbY = 0.9
        MyC(I).Rv = 0.6
        MyC(I).LF_DL = 1.2
        MyC(I).LF_LL = 1.6
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.9
        MyC(I).RtbFULT = 0.8

        I = STEELCODE_IS800_2007
        MyC(I).Name = "IS800: 2007"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 1.0#
        MyC(I).RbX = 1.0#
        MyC(I).RbY = 1.0#
        MyC(I).Rv = 0.6
        MyC(I).GammaM0 = 1.1
        MyC(I).GammaM1 = 1.2
        MyC(I).GammaM2 = 1.2
        MyC(I).IsEC3code = False
        MyC(I).InteractionMethod = 2
        MyC(I).EC3_LamdaLT0 = 0.4
        MyC(I).EC3_Beta = 0.75

        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        MyC(I).UsesMinBetaT = True
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = Math.Round(1.0# / 1.15, 5)
        MyC(I).RtbFULT = MyC(I).Rtb
        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#

        I = STEELCODE_AREMA_2021_ALLOWABLE
        MyC(I).Name = "AREMA 2021 ALL"
        MyC(I).IsService = True
        MyC(I).IsLRFD = False
        MyC(I).Ra = 0.55
        MyC(I).RbX = 0.55
        MyC(I).RbY = 0.55
        MyC(I).Rv = 0.35

        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.9
        MyC(I).RtbFULT = 0.8

        I = STEELCODE_AISC_360_22
        MyC(I).Name = "AISC 360-22"
        MyC(I).IsService = False
        MyC(I).IsLRFD = True
        MyC(I).Ra = 0.9
        MyC(I).RbX = 0.9
        MyC(I).RbY = 0.9
        MyC(I).Rv = 0.6
        MyC(I).LF_DL = 1.2
        MyC(I).LF_LL = 1.6
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.9
        MyC(I).RtbFULT = 0.8

        I = STEELCODE_AISC_360_22_ALL
        MyC(I).Name = "AISC 360-22 ALL."
        MyC(I).IsService = True
        MyC(I).IsLRFD = False
        MyC(I).Ra = 1 / 1.67
        MyC(I).RbX = 1 / 1.67
        MyC(I).RbY = 1 / 1.67
        MyC(I).Rv = 1 / 1.67 * 0.6

        MyC(I).LF_DL = 1.0#
        MyC(I).LF_LL = 1.0#
        MyC(I).UsesMinBetaT = False
        MyC(I).BetaTmin = 0.5
        MyC(I).Rtb = 0.9
        MyC(I).RtbFULT = 0.8

        MyC(I).HasCompositeCheck = True

        ' Runs over every slot, including 7 to 11, which no block fills. Those slots end with
        ' Index set, UsesMinBetaT False, BetaTmin 0.5 and all other fields untouched.
        For I = 0 To STEELCODE_AISC_360_22_ALL

            MyC(I).Index = I

            ''=================================

            If (MyC(I).IsEC3code = True) Then
                ' This test alone decides UsesMinBetaT for every slot, whatever the code block
                ' set, so only IsEC3code gives a code the BetaT floor.
                MyC(I).UsesMinBetaT = True
                MyC(I).BetaTmin = 0.5
            Else
                MyC(I).UsesMinBetaT = False
                MyC(I).BetaTmin = 0.5
            End If

            ''================================
        Next

    End Sub


    ''' <summary>
    ''' Maps a code index to a short string, returned through CODEstring, and to a Boolean result;
    ''' both parameters are ByRef, but only CODEstring is written. The result is True only for
    ''' indices 5 to 12. For example, STEELCODE_EC3_CEN gives "EC3" and True, while STEELCODE_EC3_UK
    ''' (15) matches no Case and gives Nothing and False.
    ''' </summary>
    Public Function UseSteelWorld(ByRef SteelCodeIndex As Integer, ByRef CODEstring As String) As Boolean
        Dim MyCODESTR As String = Nothing

        ' Default for indices that match no Case, and for Cases that do not set the result.
        UseSteelWorld = False

        Select Case SteelCodeIndex

            Case STEELCODE_ASD

                MyCODESTR = "AISCASD"
                UseSteelWorld = False

            Case STEELCODE_LRFD2ND
                MyCODESTR = "LRFD2"
            Case STEELCODE_LRFD3RD
                MyCODESTR = "LRFD3"
            Case STEELCODE_AASHTO2000_SERVICE
                MyCODESTR = "AASHTO2000_ALL"
            Case STEELCODE_AASHTO2000_STRENGTH
                MyCODESTR = "AASHTO2000_LRFD"
            Case STEELCODE_EC3_CEN
                MyCODESTR = "EC3"
                UseSteelWorld = True

            ' This Case returns True but sets no string, so CODEstring comes back as Nothing.
            Case STEELCODE_LRFD13th
                UseSteelWorld = True

            ' Cases 7 to 11 are literal indices with no named constant. Case 12 equals
            ' STEELCODE_EC3_ITALY_NTC, so that slot maps to "EC3", not "EC3ITALIA".
            Case 7
                MyCODESTR = "EC3ITALIA"
                UseSteelWorld = True

            Case 8
                MyCODESTR = "BS"
                UseSteelWorld = True

            Case 9
                MyCODESTR = "EC3"
                UseSteelWorld = True

            Case 10
                MyCODESTR = "CM66"
                UseSteelWorld = True

            Case 11
                MyCODESTR = "EC3"
                UseSteelWorld = True

            Case 12
                MyCODESTR = "EC3"
                UseSteelWorld = True

        End Select

        ' Written once at the end, so CODEstring is always replaced, with Nothing when no Case
        ' chose a string.
        CODEstring = MyCODESTR
    End Function
    ''' <summary>
    ''' Applies a record's BetaT floor to parallel arrays: for each index of BETAT it raises values
    ''' below BetaTmin, logs the raise in tempECHO and replaces exact-zero BETAX/BETAY values with
    ''' 0.005. BETAX, BETAY and tempECHO must be at least as long as BETAT. An out-of-range index
    ''' raises an exception that the Catch discards, which ends the pass with the earlier elements
    ''' already changed. MyC is only read.
    ''' </summary>
    Public Sub CheckMinSteelCodeBeta(ByRef MyC As Steel_Code, ByRef BETAX() As Double, ByRef BETAY() As Double, ByRef BETAT() As Double, ByRef tempECHO() As String)
        Dim I As Integer

        Try
            ' Records with UsesMinBetaT False leave all four arrays untouched, zero BETAX/BETAY
            ' included; after Set_SteelDesign_Codes, that means every record whose IsEC3code is
            ' False.
            If (MyC.UsesMinBetaT = False) Then
                Exit Sub
            End If

            For I = 0 To BETAT.GetUpperBound(0)

                ' With BetaTmin 0.5, BETAT(I) = 0.3 becomes 0.5 and tempECHO(I) gains one line
                ' ending in CRLF. A value of exactly 0.5 is not below the floor and is left as it
                ' is.
                If (BETAT(I) < MyC.BetaTmin) Then
                    tempECHO(I) = tempECHO(I) & "* Current code use min. BetaT = " & MyC.BetaTmin & vbCrLf
                    BETAT(I) = MyC.BetaTmin
                End If
                ' Only exact zeros are replaced; small nonzero values and negative values pass
                ' through unchanged.
                If (BETAX(I) = 0.0#) Then BETAX(I) = 0.005
                If (BETAY(I) = 0.0#) Then BETAY(I) = 0.005

            Next I

        Catch ex As Exception

        End Try


    End Sub

End Module
