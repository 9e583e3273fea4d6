' Wall and pile type codes that WallTypeClass stores in W.WallType and W.PileType (and saved files
' carry as integers). Wall types: 0 soldier pile, 1 sheet pile, 2 secant, 3 tangent, 4 diaphragm,
' 5 SPTC, 6 custom (7 is a literal elsewhere). Pile types as MOD_Walls.DefaultsAndLookups reads WCLASS.PileType:
' 0 RC, 1 steel beam, 2 pipe (micropile), 3 and 4 channels.
Partial Module MOD_WallTypeClass
    Public Const Wall_TYPE_DIAF As Integer = 4
    Public Const Wall_TYPE_SPTC As Integer = 5
    Public Const Wall_TYPE_Custom As Integer = 6

    Public Const Pile_TYPE_Beam As Integer = 1
    Public Const Pile_TYPE_Double_Channel As Integer = 3
    Public Const Pile_TYPE_Single_Channel As Integer = 4
    Public Const Pile_TYPE_Micropali_con_Riemp As Integer = 5
    Public Const Pile_TYPE_SoilMix As Integer = 6
End Module
