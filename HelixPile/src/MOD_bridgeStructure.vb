''' <summary>
''' Moves bridge data between a BridgeModel and the FRM_bridgeStructure form. LoadBridgeonForm fills
''' the form in a fixed order: deck geometry and pier locations, then the span list, then the pier
''' list. loadBridgeGeoOnModel reads the edited geometry and pier locations back and applies them to
''' the model. The two directions use inverse conversions for curvature and inclination, so a save
''' followed by a reload shows the same values.
''' </summary>
Module MOD_bridgeStructure
    Sub LoadBridgeonForm(ByRef form As FRM_bridgeStructure, ByRef model As BridgeModel)
        loadBridgeGeoOnForm(form, model)
        loadBridgeSpansOnForm(form, model)
        loadBridgePiersOnForm(form, model)
        loadBridgeAbutmentsOnForm(form, model)
    End Sub

    Sub loadBridgeGeoOnForm(ByRef form As FRM_bridgeStructure, ByRef model As BridgeModel)
        form.lengthdeck.Text = model.Deck.DeckPlanGeometry.Length
        ' Curvature is shown as 1/radius less the 1e-7 that loadBridgeGeoOnModel adds back, so a
        ' saved radius reloads unchanged and the 1e7 radius of a straight deck shows 0. A zero
        ' radius gives Infinity here, and the next check then shows it as 0.
        form.deckcurvature.Text = (1 / model.Deck.DeckPlanGeometry.RadiusCurv - 0.0000001).ToString("G15")
        If model.Deck.DeckPlanGeometry.RadiusCurv = 0 Then
            form.deckcurvature.Text = 0
        End If
        ' Inclination is stored as a fraction and shown as a percent, for example 0.02 shows 2;
        ' loadBridgeGeoOnModel divides by 100.
        form.deckelevation.Text = model.Deck.DeckVerticalGeometry.inclination * 100

        form.DGV_pierlocations.Rows.Clear()
        ' There is one pier row per span except the last, because each pier sits at the end of a
        ' span. With 3 spans, Pier 1 is at spans(0).Lf and Pier 2 is at spans(1).Lf.
        For i = 0 To model.Deck.spans.Count - 2
            form.DGV_pierlocations.Rows.Add()
            form.DGV_pierlocations.Rows(i).Cells(0).Value = "Pier " + (i + 1).ToString
            form.DGV_pierlocations.Rows(i).Cells(1).Value = model.Deck.spans(i).Lf
        Next
    End Sub
    Sub loadBridgeSpansOnForm(ByRef form As FRM_bridgeStructure, ByRef model As BridgeModel)
        form.DGV_spans.Rows.Clear()
        For i = 0 To model.Deck.spans.Count - 1
            form.DGV_spans.Rows.Add()
            ' The label gives the span's start and end station, for example "span 2, 30m to 60m ".
            form.DGV_spans.Rows(i).Cells(0).Value = "span " + (i + 1).ToString + ", " + model.Deck.spans(i).Li.ToString + "m to " +
                                         model.Deck.spans(i).Lf.ToString + "m "
            form.DGV_spans.Rows(i).Cells(1).Value = "edit"
        Next
    End Sub
    Sub loadBridgePiersOnForm(ByRef form As FRM_bridgeStructure, ByRef model As BridgeModel)
        form.DGV_piers.Rows.Clear()
        For i = 0 To model.pierComponents.Count - 1
            form.DGV_piers.Rows.Add()
            ' Coordinates are rounded to 2 decimals for display only, and the model keeps full
            ' precision.
            form.DGV_piers.Rows(i).Cells(0).Value = "Pier " + (i + 1).ToString + ", x: " +
                                         Math.Round(model.pierComponents(i).startpoint.x, 2).ToString + " m , y:" + Math.Round(model.pierComponents(i).startpoint.y, 2).ToString + " m "
            form.DGV_piers.Rows(i).Cells(1).Value = "edit"
        Next
    End Sub
    Sub loadBridgeAbutmentsOnForm(ByRef form As FRM_bridgeStructure, ByRef model As BridgeModel)
    End Sub

    Sub loadBridgeGeoOnModel(ByRef form As FRM_bridgeStructure, ByRef model As BridgeModel)
        Dim Lfs As New List(Of Double)
        For i = 0 To form.DGV_pierlocations.Rows.Count - 1
            ' Cell values and text boxes are converted to Double implicitly, so non-numeric input
            ' raises an error here or on the next call.
            Lfs.Add(form.DGV_pierlocations.Rows(i).Cells(1).Value)
        Next
        ' The radius is rebuilt as 1/(curvature + 1e-7), so a curvature of 0 gives a radius of 1e7
        ' instead of dividing by zero.
        model.addDeckPropertiesAdjustExisting(form.lengthdeck.Text, 1 / (form.deckcurvature.Text + 0.0000001), form.deckelevation.Text / 100, Lfs, True)
        ' The piers are adjusted with the same location list that was just given to the deck.
        model.adjustPiers(Lfs)


    End Sub


End Module
