' Declares one value-type record that only stores result data and performs no computation. Nearly
' all of its fields are one-dimensional Double arrays, and the last three hold arrays of RT_Line,
' HelicalPileResults and PYresponse elements. No field is sized or filled here, so any code that
' reads a field must first make sure an array has been assigned to it. Nothing in the declaration
' ties the array lengths together, so any agreement between them depends entirely on the code that
' fills them.
Imports GeometryLibNet
Imports MathNet.Numerics


Partial Module MOD_RT_WALL
    ''' <summary>
    ''' Because this is a Structure, assigning it or passing it ByVal copies the array references
    ''' rather than the arrays, so a copy and its source share element contents until a field is
    ''' reassigned.
    ''' </summary>
    Structure RT_Wall_Results
        ''' <summary>
        ''' This field, like every other field in the record, is declared without bounds and so
        ''' starts as Nothing; indexing it before an array is assigned throws a
        ''' NullReferenceException.
        ''' </summary>
        Dim Wwall() As Double
        Dim Nres_Soil() As Double
        Dim Nres_SUP() As Double
        Dim Nres_water() As Double
        Dim Fuplift_water() As Double
        Dim Nres_Loads() As Double
        Dim Ndr_Loads() As Double


        Dim FZdown_LL() As Double
        Dim FZup_LL() As Double
        Dim FZdown_LP() As Double
        Dim FZup_LP() As Double
        Dim FZdown_FL() As Double
        Dim FY_EQwall() As Double
        Dim FY_EQsoil() As Double
        Dim FZup_FL() As Double
        Dim FY_SoilXY() As Double
        Dim FZdfr_Edge() As Double


        Dim Nbase() As Double
        Dim FZdown_LL_U() As Double
        Dim FZup_LL_U() As Double
        Dim FZdown_LP_U() As Double
        Dim FZup_LP_U() As Double
        Dim FZdown_FL_U() As Double
        Dim FZup_FL_U() As Double

        'Fricion
        Dim FXres_SoilX() As Double
        Dim FXres_Sup() As Double
        Dim FXres_LP() As Double
        Dim FXres_LL() As Double
        Dim FXres_LP_U() As Double
        Dim FXres_LL_U() As Double
        Dim FXresKey() As Double
        Dim FXres() As Double

        Dim FXdr_SoilX() As Double
        Dim FDR_Edge() As Double
        Dim FXdr_Water() As Double
        Dim FXres_Water() As Double
        Dim FXdr_EQwall() As Double
        Dim FXdr_EQbackface() As Double
        Dim FxDR_FL() As Double
        Dim FxDR_LP() As Double
        Dim FxDR_LL() As Double
        Dim FxDR_FL_U() As Double
        Dim FxDR_LP_U() As Double
        Dim FxDR_LL_U() As Double
        Dim FXdr_SUP() As Double
        Dim FxDR() As Double

        Dim MresW() As Double
        Dim Mres_SoilY() As Double
        Dim Mres_SoilXY() As Double
        Dim Mres_LoadsX() As Double
        Dim Mres_LoadsY() As Double
        Dim Mres_FL() As Double
        Dim Mres_LL() As Double
        Dim Mres_LP() As Double
        Dim Mres_FL_U() As Double
        Dim Mres_LL_U() As Double
        Dim Mres_LP_U() As Double
        Dim MRes_Zfriction() As Double
        Dim MresTotal() As Double

        Dim Mdr_SoilX() As Double

        Dim Mdrive_WaterX() As Double
        Dim Mdrive_WaterY() As Double
        Dim Mres_WaterX() As Double
        Dim Mres_WaterY() As Double

        Dim M_EQsoil() As Double
        Dim M_EQwall() As Double
        Dim M_EQbackface() As Double

        Dim Mdr_FL() As Double
        Dim Mdr_LL() As Double
        Dim Mdr_LP() As Double

        Dim Mdr_FL_U() As Double
        Dim Mdr_LL_U() As Double
        Dim Mdr_LP_U() As Double

        Dim Mdrive_LoadsX() As Double
        Dim Mdrive_LoadsY() As Double

        Dim MDR_Edge() As Double

        Dim Mdr() As Double
        Dim Mnet() As Double

        Dim qMax() As Double
        Dim qMin() As Double


        Dim FSrot() As Double
        Dim FSpas() As Double

        'BEARING CAPACITY
        Dim Nbase_BC() As Double
        ''' <summary>
        ''' The _BC fields are stored separately from the same-named fields without the suffix, such
        ''' as MresTotal and Mdr, so writing one set leaves the other unchanged.
        ''' </summary>
        Dim MresTotal_BC() As Double
        Dim Mdr_BC() As Double
        Dim B_BC() As Double
        Dim eXX_BC() As Double
        Dim qMax_BC() As Double
        Dim Qu_BC() As Double
        Dim FSbear_BC() As Double

        'CPT
        Dim Qu() As Double
        ''' <summary>
        ''' FSbear and Qu are independent of FSbear_BC and Qu_BC, and both pairs exist side by side
        ''' in the same record.
        ''' </summary>
        Dim FSbear() As Double


        ''' <summary>
        ''' These fields hold elements of other declared types instead of Double, but they share the
        ''' same Nothing default as the numeric arrays.
        ''' </summary>
        Dim BackRT() As RT_Line

        Dim PileRES() As HelicalPileResults
        Dim PYresp() As PYresponse

    End Structure






End Module
