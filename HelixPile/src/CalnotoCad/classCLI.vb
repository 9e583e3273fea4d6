' initCommand records a numeric command code, gives codes 1000 to 1003 an accessory, and repaints.
' commit, called when input is complete, turns the accessory's vertices or size into viewports on
' the project and then leaves the command. Codes 1000 and 1001 reshape the shared export viewport,
' and 1002 adds a new named viewport.
Namespace CalnotoCad
Friend Class classCLI
    Inherits baseClassCLI
    Public Sub New(_pr As classProject, _drUI As classDrawingUI)
        parentProject = _pr
        drState = _drUI
    End Sub
    Public Function getDrState() As classDrawingUI
        Return drState
    End Function
    Public Function getProject() As classProject
        Return parentProject
    End Function
    Public Overrides Function initCommand(com As Long) As Boolean
        Select Case com
            Case 1000
                activeCommand = 1000
                activeAccessory = New accessory(3)
            Case 1001
                activeCommand = 1001
                activeAccessory = New accessory(6)
            Case 1002
                activeCommand = 1002
                activeAccessory = New accessory(6)
            Case 1003
                activeCommand = 1003
                activeAccessory = New accessory(6)
            Case Else
                activeCommand = com
        End Select

        drState.updateView
        Return True
    End Function


    Public Overrides Function doubleClickManager(sender As Object, e As System.Windows.Forms.MouseEventArgs, drstate As baseclassDrawingUI) As Boolean
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            ' A middle-button double click fits the whole drawing with 10 drawing units of
            ' padding.
            drstate.zoomToExtend(getProject.getDrawingBoundBox, 10)
            drstate.updateView
        End If
    End Function

    Public Overrides Function commit(Optional repeat As Boolean = False) As Boolean
        ' The base commit runs before the command-specific handling.
        MyBase.commit(repeat)

        Select Case activeCommand
            Case 1000 'vport
                ' With fewer than two vertices the export viewport is left as it was, but the
                ' command still exits.
                If activeAccessory.getVertexList.Count > 1 Then
                    parentProject.exportViewport.setViewportByPoints(activeAccessory.getVertexList(0), activeAccessory.getVertexList(1))
                    parentProject.exportViewport.color = 20
                    parentProject.exportViewport.displayFilled = True
                End If
                exitCommand(False)
            Case 1001 'vport 1001
                parentProject.exportViewport.setViewportByPointAndSize(activeAccessory.getVertexList(0), activeAccessory.size.x, activeAccessory.size.y)
                parentProject.exportViewport.color = 20
                parentProject.exportViewport.displayFilled = True
                exitCommand(False)
            Case 1002 'de comando rectangular (click+size)
                Dim vp1 As New sViewport(activeAccessory.name)
                vp1.setViewportByPointAndSize(activeAccessory.getVertexList(0), activeAccessory.size.x, activeAccessory.size.y)
                ' Int(Rnd() * 9) + 1 gives a whole number from 1 to 9.
                vp1.color = Int(Rnd() * 9) + 1
                vp1.displayFilled = True
                vp1.exportableAsLayout = True
                ' This adds directly rather than through addViewport, so a name already in the
                ' dictionary raises an exception out of commit.
                parentProject.viewports.Add(vp1.name, vp1)
                exitCommand(False)
            Case 1003
                exitCommand(False)
        End Select
        Return True
    End Function
End Class
End Namespace
