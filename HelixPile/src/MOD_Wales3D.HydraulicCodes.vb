' Codes of hydraulic waler parts as MOD_Wales3D.HydraulicWaleSegments and .DrawSingleJoint use them.
Partial Module MOD_Wales3D
    Partial Public Class HYDwaleComponent
        ' Segment types (HYDwaleSEG.Type, getWidthByType): main pipe 0, then the codes
        ' getTypeAtStartEnd gives at a ram's ends: outer pipe 1, inner pipe 2, transition 3.
        ' As component types WALECOMP_PIPE is HYDWALECOMP_MAIN and WALECOMP_HY is HYDWALECOMP_HYDRAULIC.
        Public Const WALECOMP_PIPE As Integer = HYDWALECOMP_MAIN
        Public Const WALECOMP_HY As Integer = HYDWALECOMP_HYDRAULIC
        Public Const WALECOMP_PIPEOUT As Integer = 1
        Public Const WALECOMP_PIPEIN As Integer = 2
        Public Const WALECOMP_TRANSITION As Integer = 3
        ' verIndex of getTypeAtStartEnd
        Public Const START As Integer = 0
        Public Const END_T As Integer = 1
    End Class
End Module

Partial Module MOD_HydraulicWales
    Partial Public Class HydraulicWale
        ' Joint shapes (JointDimensions.Type) as the joint drawing numbers them: A internal (pin in
        ' the pipe axis), B external, C internal L-angle, D transverse.
        Public Const JT_TYPE_A As Integer = 0
        Public Const JT_TYPE_B As Integer = 1
        Public Const JT_TYPE_C As Integer = 2
        Public Const JT_TYPE_D As Integer = 3
    End Class
End Module
