' Fills the FHWA option drop-down lists from the Helical_Pile lookup tables, then writes each
' choice the user makes back into MySPTemp as a numeric code. Items are added in index order, so a
' list's SelectedIndex equals the index passed to the lookup. The handlers rely on
' UpdateFHWADFLTOpts having filled the lists first.
Imports HelixPile.MOD_Helical
Partial Public Class FRM_HelicalPileSupport
    Inherits System.Windows.Forms.Form

#Region "form specific Code"
    Private Sub UpdateFHWADFLTOpts()
        Dim I As Integer
        For I = 0 To 17
            Me.CBX_FHWA_DBCODE.Items.Add(Helical_Pile.DeepFoundationTypeCodeShort(I) + ": " + Helical_Pile.DeepFoundationTypeDescription(I))
        Next
        For I = 0 To 17
            Me.CBX_TipTreatment.Items.Add(Helical_Pile.GetPileTipTreatmentCode(I) + ": " + Helical_Pile.GetPileTipTreatmentDescription(I))
        Next
        For I = 0 To 8
            CBX_DriveSequence.Items.Add(Helical_Pile.DriveSequenceDescription(I))
        Next
        For I = 0 To 13
            CBX_DriveSequence2.Items.Add(Helical_Pile.DriveSequence2Description(I))
        Next
        For I = 0 To 2
            CBX_ConcretePlacement.Items.Add(Helical_Pile.ConcretePlacementDescription(I))
        Next
        For I = 0 To 6
            CBX_BottomCleanOut.Items.Add(Helical_Pile.BottomCleanOutDescription(I))
        Next
    End Sub

#End Region

#Region "AddedListBoxes"

    ''' <summary>
    ''' SelectionChangeCommitted fires only when the user picks an item, so setting SelectedIndex in
    ''' code does not write back to MySPTemp.
    ''' </summary>
    Private Sub CBX_DriveSequence_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DriveSequence.SelectionChangeCommitted
        MySPTemp.DriveSequenceCode = CBX_DriveSequence.SelectedIndex
    End Sub
    Private Sub CBX_DriveSequence2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DriveSequence2.SelectionChangeCommitted
        MySPTemp.DriveSequence2Code = CBX_DriveSequence2.SelectedIndex
    End Sub
    Private Sub CBX_ConcretePlacement_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_ConcretePlacement.SelectionChangeCommitted
        MySPTemp.ConcretePlacementMethod = CBX_ConcretePlacement.SelectedIndex
    End Sub
    Private Sub CBX_BottomCleanOut_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_BottomCleanOut.SelectionChangeCommitted
        MySPTemp.BottomCleanOutMethod = CBX_BottomCleanOut.SelectedIndex
    End Sub
    ''' <summary>
    ''' The list position is stored as the code directly, which matches the 0 to 17 fill order.
    ''' </summary>
    Private Sub CBX_FHWA_DBCODE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_FHWA_DBCODE.SelectionChangeCommitted
        MySPTemp.DeepFoundationTypeCode = Me.CBX_FHWA_DBCODE.SelectedIndex
    End Sub
    Private Sub CBX_FHWA_TipTreatment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_TipTreatment.SelectionChangeCommitted
        MySPTemp.PileTipTreatment = Me.CBX_TipTreatment.SelectedIndex
    End Sub
#End Region

End Class
