' Routes mouse clicks into the active command's accessory and announces finished commands through
' the commandExited event. clickManager resolves each click to a world or snapped vertex and feeds
' it to activeAccessory. Once the accessory reports completion, it calls nextstep, which commits.
' Right clicks either commit or exit depending on flag_RightClickCommits. activeCommand,
' activeAccessory and the two flags form the command state that exitCommand resets. drawAuxObjects
' refreshes the snap point and draws the preview and pointer each frame. The Overridable hooks
' supply dispatching, snapping and commit behaviour.
Namespace CalnotoCad
Class baseClassCLI

    Public Class EventArgsCLI
        Inherits EventArgs
        Public Property commandID As Integer
        Public Property message As String
        Public Property commandCompleted As Boolean

    End Class

    Sub New()

    End Sub

    Sub New(_pr As classProject, _drUI As baseclassDrawingUI)
        parentProject = _pr
        drState = _drUI
    End Sub

    ''' <summary>
    ''' Raises commandExited with eventReceiver, not this instance, as the sender, so handlers see
    ''' whatever object was assigned there.
    ''' </summary>
    Public Overridable Function broadcastResult(commandID As Integer, msg As String, commandCompleted As Boolean) As Boolean
        Dim eventArgs As New EventArgsCLI With {.commandID = commandID, .message = msg, .commandCompleted = commandCompleted}
        RaiseEvent commandExited(eventReceiver, eventArgs)
    End Function


    Event commandExited As EventHandler

    Private Sub OnReceive(e As EventArgs)
        RaiseEvent commandExited(Me, e)
    End Sub


    Overridable Function getPointer() As sPointerType
        Return drState.pointer
    End Function


    Friend Function getLastCommand() As Long
        Return LastCommand
    End Function


    Public Function tokenize(command_line As String) As String()
        Return command_line.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
    End Function


    Sub repeatLastCommand()
        initCommand(LastCommand)
    End Sub


    ''' <summary>
    ''' LastCommand is recorded before anything is cleared so that repeatLastCommand can restart it.
    ''' With repeat, the command and its accessory stay active with an emptied vertex list.
    ''' Otherwise the command, accessory, flags and pointer return to their idle defaults. The snap
    ''' flag is cleared in both cases.
    ''' </summary>
    Sub exitCommand(Optional repeat As Boolean = False)
        LastCommand = activeCommand
        If Not IsNothing(activeAccessory) Then
            activeAccessory.reset()
        End If
        If repeat = False Then
            activeCommand = 0
            activeAccessory = Nothing
            flag_RightClickCommits = False
            flag_AddVertexAdvances = True
            getPointer.pointerType = sPointerType.sPointerWidget.NORMAL
            getPointer.snapType = sPointerType.sSnapType.OFF
        End If
        getPointer.snapped = False

    End Sub


    Function clickManager(sender As Object, e As MouseEventArgs, drstate As baseclassDrawingUI, doubleClick As Boolean) As Boolean
        Dim commandflag As Boolean = False
        Dim world_point As PointF = drstate.translateScreenCoord(e.X, e.Y)

        Dim my_vert As sVertexType

        ' A snapped pointer overrides the clicked position, so the vertex lands exactly on the
        ' snap target.
        If (getPointer().snapped = True) Then
            my_vert = New sVertexType(getPointer().snapX, getPointer().snapY)
        Else
            my_vert = New sVertexType(world_point.X, world_point.Y)
        End If

        ' A double click goes to doubleClickManager first and ends processing only when that
        ' handler claims it. Otherwise it continues as a normal click.
        If doubleClick = True Then


            If doubleClickManager(sender, e, drstate) Then
                Return True
            End If
        End If

        If e.Button = MouseButtons.Left Then
            If inCommand() Then
                ' When the accessory reaches its required count, nextstep is called with repeat
                ' True.
                If activeAccessory.addVertex(my_vert, flag_AddVertexAdvances) Then
                    nextstep(True)
                    commandflag = True
                End If

            Else

                If noCommandClickManager(sender, e, drstate) Then
                    Return True
                End If
            End If
        ElseIf e.Button = MouseButtons.Right Then
            If inCommand() = False Then
                contextMenuShow()

            Else
                ' A right click inside a command either finishes it or abandons it, depending on
                ' flag_RightClickCommits.
                If flag_RightClickCommits Then
                    commit()
                Else
                    exitCommand()
                End If
                commandflag = True

            End If
        End If

        ' True when a command step completed or a command consumed a right click.
        Return commandflag

    End Function


    Friend Function inCommand() As Boolean
        ' activeCommand is an Integer tested as a Boolean, so any nonzero ID counts as active and
        ' 0 means idle.
        If activeCommand Then
            Return True
        Else
            Return False
        End If
    End Function


    Friend Sub contextMenuShow()
        drState.contextMenuShow()
    End Sub


    Overridable Sub drawAuxObjects(surf As Graphics)
        ' The snap point is recomputed each frame before drawing. The base getSnapPoint returns
        ' Nothing, so without an override the pointer is never snapped. The pointer is drawn last
        ' so it sits above the preview.
        getPointer().setSnapPoint(getSnapPoint(getPointer().snapType))
        If Not IsNothing(activeAccessory) Then
            activeAccessory.draw(surf, drState)
        End If
        getPointer().draw(surf)
    End Sub


    Overridable Function dispatcher(command_line As String) As Boolean
        ' Empty input reaches the end without a Return and yields False.
        If command_line <> "" Then
            Return True
        End If
    End Function

    Overridable Function initCommand(com As Long) As Boolean

        ' Only records the command and refreshes the view; no accessory is created here.
        activeCommand = com

        drState.updateView()


        Return True
    End Function

    Overridable Function doubleClickManager(sender As Object, e As MouseEventArgs, drstate As baseclassDrawingUI) As Boolean
        Return False
    End Function


    Overridable Function noCommandClickManager(sender As Object, e As MouseEventArgs, drstate As baseclassDrawingUI) As Boolean
        Return False
    End Function

    Overridable Function nextstep(Optional repeat As Boolean = False) As Boolean
        Return commit(repeat)
    End Function

    Overridable Function commit(Optional repeat As Boolean = False) As Boolean
        ' Reports the active command to listeners as completed and always returns True.
        broadcastResult(activeCommand, "Callback test", True)
        Return True

    End Function


    ''' <summary>
    ''' 0 is the idle state that inCommand checks for.
    ''' </summary>
    Friend activeCommand As Integer = 0
    Friend command_stack As New List(Of String)
    Friend parentProject As baseClassProject
    Friend drState As baseclassDrawingUI
    Friend activeAccessory As accessory
    Friend flag_RightClickCommits As Boolean = False
    ''' <summary>
    ''' Passed to addVertex so that commands can store clicks without advancing their step count.
    ''' </summary>
    Friend flag_AddVertexAdvances As Boolean = True
    Friend LastCommand As Integer = 0

    Friend Overridable Function getSnapPoint(type As Long) As sVertexType
        Return Nothing

    End Function

    Friend eventReceiver As Object

End Class
End Namespace
