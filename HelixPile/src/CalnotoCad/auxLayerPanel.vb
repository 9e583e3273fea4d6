' Builds a scrollable, left-docked column of checkboxes, one for each layer in a supplied
' collection, and keeps each layer's on/frozen flags in step with its box. The constructor reads
' each layer's starting state through getLayerVisibility and wires each box to layerToggle.
' layerToggle looks the layer up again by the box's text and then refreshes the panel's parent so
' the drawing shows the change. The collection must therefore be keyed by layer name. Dispose
' releases the panel.
Imports System.Windows.Forms
Imports HelixPile.CalnotoCad

Namespace CalnotoCad
    Friend Class auxLayerPanel
        Implements IDisposable

        Private layersPanel As FlowLayoutPanel
        Private layersCol As Collection

        Public Sub New(ByVal parentObject As Object, ByVal layerCollection As Collection,
                   Optional ByVal loc_X As Integer = 0, Optional ByVal loc_Y As Integer = 0,
                   Optional ByVal width As Integer = 220, Optional ByVal height As Integer = 400)

            Dim local_width As Integer = width

            If IsNothing(layersPanel) Then
                'create the panel.
                layersPanel = New FlowLayoutPanel
                ' Kept so the event handlers can find layers later by name.
                layersCol = layerCollection

                With layersPanel
                    .BackColor = Drawing.Color.DarkGray
                    .Location = New Drawing.Point(loc_X, loc_Y)
                    .Height = height
                    .Width = local_width + 30
                    .FlowDirection = FlowDirection.TopDown
                    .Padding = New Padding(2, 0, 2, 0)
                    .AutoScroll = True
                    .WrapContents = False
                    .Dock = DockStyle.Left
                    .Parent = parentObject
                End With
                'create checkbox for each layer on the collection, add it to the control.
                For Each ly As sLayerClass In layerCollection
                    Dim cb As New CheckBox
                    With cb
                        .Padding = New Padding(2, 0, 2, 0)
                        .Width = local_width

                        .BackColor = ly.getColor()
                        ' Picks white text on dark colours. The weighted sum is a perceived
                        ' brightness from 0 to 255: pure blue (0,0,255) gives 29.07, so 1 - 0.114
                        ' = 0.886 > 0.5 and the text turns white, while yellow (255,255,0) gives
                        ' 0.114 and keeps the default text colour.
                        If 1 - (0.299 * .BackColor.R + 0.587 * .BackColor.G + 0.114 * .BackColor.B) / 255 > 0.5 Then
                            .ForeColor = Color.White
                        End If

                        .Text = ly.name
                        ' The box starts ticked only for a layer that is on and not frozen.
                        .Checked = getLayerVisibility(ly.name)
                    End With
                    layersPanel.Controls.Add(cb)
                    AddHandler cb.CheckedChanged, AddressOf layerToggle
                    AddHandler cb.MouseEnter, AddressOf layerPanelFocus
                Next

                ' A blank checkbox with no handlers ends the list.
                layersPanel.Controls.Add(New CheckBox)
                layersPanel.Visible = True
            Else
                layersPanel.Dispose()
                layersPanel = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            layersPanel.Dispose()
            layersPanel = Nothing
        End Sub

        Public Sub layerPanelFocus(sender As Object, e As EventArgs)
            layersPanel.Focus()
        End Sub

        Public Sub layerToggle(sender As Object, e As EventArgs)
            Dim sndr As CheckBox = sender
            Dim locLayer As sLayerClass = layersCol(sndr.Text)
            ' A visible layer is turned off and frozen. Any other combination, whether off or
            ' frozen, becomes on and unfrozen, which matches the rule getLayerVisibility uses for
            ' the tick.
            If locLayer.isLayerON And Not locLayer.isLayerFrozen Then
                locLayer.isLayerON = False
                locLayer.isLayerFrozen = True
            Else
                locLayer.isLayerON = True
                locLayer.isLayerFrozen = False
            End If

            layersPanel.Parent.Refresh()
        End Sub

        Private Function getLayerVisibility(ByVal name As String) As Boolean
            Dim locLayer As sLayerClass = layersCol(name)
            Dim Flag As Boolean = False
            If locLayer.isLayerON And Not locLayer.isLayerFrozen Then Flag = True
            Return Flag
        End Function
    End Class

End Namespace
