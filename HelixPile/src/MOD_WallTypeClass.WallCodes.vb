' Wall type and pile type codes that WallTypeClass writes into a wall (Wall.WallType, Wall.PileType).
' Wall types as the rest of the code reads them: 0 soldier pile wall, 1 sheet piles, 2 secant piles,
' 3 tangent piles, 4 diaphragm wall, 5 soldier piles in tremie concrete, 6 custom, 8 combined sheet
' piles, 9 box sheet piles, 10 beam. Pile types: 0 reinforced concrete pile (the only one in old files),
' 1 steel section, 2 steel pipe, 3/4 channels; 0, 8 and 14 are the round piles drawn as circles.
Partial Module MOD_WallTypeClass
    Public Const Wall_TYPE_MP As Integer = 0
    Public Const Wall_TYPE_SP As Integer = 1
    Public Const Wall_TYPE_PALI_SEC As Integer = 2
    Public Const Wall_TYPE_PALI_TANG As Integer = 3
    Public Const Wall_TYPE_ComboSP As Integer = 8
    Public Const Wall_TYPE_BoxSheet As Integer = 9
    Public Const Pile_TYPE_RC As Integer = 0
    Public Const Pile_TYPE_Micropali As Integer = 2
    Public Const Pile_TYPE_Timber As Integer = 14
End Module
