' Builds the right toe berm soil zone as a four-vertex path taken from labelled surface points,
' and returns Nothing when any required label is missing.
Imports HelixPile.DesingSectionCategorySimple


Partial Module MOD_DesignSection

Partial Public Class DesignSection


        Private Function GenerateBreakWaterToeSoilZoneRight(ByRef valPOS As List(Of String), ByRef surfacePTS As List(Of Dpoint), ByRef MyN As Integer, ByRef embT As EmbankmentTemplate, ByRef nST As Integer, ByRef P3 As Project3D_Deep) As SoilZone

            Dim i0 As Integer

            i0 = valPOS.IndexOf("TOE_BERMRIGHT_TOP_LEFT")
            ' valPOS and surfacePTS are read in parallel, so a label's index in valPOS picks its
            ' point in surfacePTS.
            If i0 < 0 Then Return Nothing

            Dim newSZtoe As New SoilZone, DP As New List(Of Dpoint), tempPT As Dpoint
            newSZtoe.Name = "Toe berm right"

            tempPT = surfacePTS(i0)
            ' The base vertex sits TOE_BERM_HEIGHT below the top-left point and height times slope
            ' to its left; height 2 and slope 1.5 at (10,5) give (7,3).
            DP.Add(New Dpoint With {.X = tempPT.X - embT.TOE_BERM_HEIGHT * embT.TOE_BERM_SLOPE, .Y = tempPT.Y - embT.TOE_BERM_HEIGHT})
            DP.Add(New Dpoint With {.X = tempPT.X, .Y = tempPT.Y})
            i0 = valPOS.IndexOf("TOE_BERMRIGHT_TOP_RIGHT")
            If i0 < 0 Then Return Nothing
            DP.Add(New Dpoint With {.X = surfacePTS(i0).X, .Y = surfacePTS(i0).Y})
            i0 = valPOS.IndexOf("TOE_BERMRIGHT_END")
            If i0 < 0 Then
                Return Nothing
            Else
                DP.Add(New Dpoint With {.X = surfacePTS(i0).X, .Y = surfacePTS(i0).Y})
            End If

            Dim soilTypeIndex As Integer
            soilTypeIndex = CInt(BreakwaterGenerateSoilTypeIndex(P3, embT.SOIL_TAG_TOE_BERM))
            ' Vertices go in as base, top-left, top-right, end.
            newSZtoe.SetFromDpointPath(DP, MyN, nST, soilTypeIndex)
            Return newSZtoe

        End Function

End Class


End Module
