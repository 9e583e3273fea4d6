Partial Public Module MOD_LoadTypes
    ''' <summary>
    ''' Load categories by their stored index (Load.Type). The order and names follow the factor
    ''' table of MOD_SoilCodes.SetSoilCaseLoadFactors: 0 dead, 1 live, 2 seismic, 3 to 26 the
    ''' AASHTO load types, 27 to 41 marine and other loads, 42 to 58 AS1170 and flood loads.
    ''' </summary>
    Public Class LoadType
        Public Const NORMAL As Integer = 0
        ''' <summary>Wave uplift pressure is stored as the wave load type WV.</summary>
        Public Const UpliftPressure As Integer = 28

        Public Shared LoadType_Describe() As String = DefaultDescriptions()

        Private Shared Function DefaultDescriptions() As String()
            Return New String() {"Dead Load", "Live Load", "Seismic", "Creep CR", "DW (wearing surf)", "DDRAG",
                "EH (earth)", "EL locked-in F", "ES (earth sur)", "EV Earth Vert", "PS (post secondary)", "SH (shrinkage)",
                "BR (braking)", "CE (veh. centrifugal)", "CT (veh. collision)", "CV (vessel collision)", "FR (Friction load)",
                "IC (Ice Load)", "IM (veh. dynamic)", "LS (live surch)", "PL (pedestrian)", "SE (F by settlement)",
                "TG (F temp grad)", "TU (F uniform temp.)", "WA (Water-Stream load)", "WL (Wind on live)", "WS (Wind on structure)",
                "WT Tidal Lag", "WV Wave", "FA_T Apron Traffic", "FA_C Apron Cargo", "FA_L Apron Liquid Prod.", "FA_B Berthing Ch.",
                "BT_D Berthing Des.", "MR Mooring Normal&Extreme", "MR_E Mooring Extreme", "TH Thermal", "Snow", "CR.LL Crane Live",
                "CR.DL Crane Dead", "ICE Secretion load", "Blast Load", "AS1170 Floors distributed", "AS1170 Floors distributed storage",
                "AS1170 Roofs distributed (floor use)", "AS1170 Roofs distributed other", "AS1170 Floors concentrated",
                "AS1170 Floors concentrated domestic", "AS1170 Roofs concentrated (floor use)", "AS1170 Roofs concentrated other",
                "AS1170 Roofs concentrated balustrades", "AS1170 Long-term machine tare weight", "FLC Flood coastal",
                "FLNC Flood noncoastal", "AS1170 Liquid pressure well defined", "AS1170 Liquid pressure not well defined",
                "AS1170 Ponding", "AS1170 Earth pressure (unfavourable)", "AS1170 Earth pressure"}
        End Function

        ''' <summary>Restores the default descriptions into D (FRM_Main passes LoadType_Describe).</summary>
        Public Shared Sub ResetLoadTypeDescriptions(ByRef D() As String)
            D = DefaultDescriptions()
            LoadType_Describe = D
        End Sub

        ''' <summary>
        ''' Permanent loads are those factored with the permanent factor F_LP in the basic soil code
        ''' (dead, creep, wearing surface, downdrag, earth, locked-in, post-tension, shrinkage), plus
        ''' crane dead load, machine tare weight, liquid and earth pressures of AS1170.
        ''' </summary>
        Public Shared Function IsPermanent(ByVal T As Integer) As Boolean
            Select Case T
                Case 0, 3 To 11, 39, 51, 54, 55, 57, 58 : Return True
                Case Else : Return False
            End Select
        End Function

        ''' <summary>The short code of a description: the text before the first blank or bracket.</summary>
        Public Shared Function QuickDescription(ByVal T As Integer) As String
            If T < 0 OrElse T > LoadType_Describe.GetUpperBound(0) Then Return "L" & T
            Dim s As String = LoadType_Describe(T)
            Dim k As Integer = s.IndexOfAny(New Char() {" "c, "("c})
            If k > 0 Then s = s.Substring(0, k)
            Return s
        End Function
    End Class
End Module
