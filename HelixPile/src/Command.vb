''' <summary>
''' Tracks named editor commands and keeps each one's on/off state in step with its user interface
''' controls. DeepCommand holds a name and a status; SetStatus copies the status onto an optional
''' ribbon button object and an optional ToolStripButton. DeepCommandManager keeps one shared list
''' of registered commands. PushButton clears every entry and then switches on the first one whose
''' name matches, so after a push at most one command is on. IsActive and IsDrawButtonPushed only
''' see commands that were first registered through AddCommand.
''' </summary>
Public Class DeepCommand

#Region "Variables and properties"
    Dim name As String
    Dim status As Boolean
    ''' <summary>
    ''' Held as Object so SetStatus can set Selected or Pressed through late binding; the member is
    ''' resolved at run time.
    ''' </summary>
    Dim button As Object
    Dim tool As System.Windows.Forms.ToolStripButton
#End Region

#Region "New"
    Public Sub New()

    End Sub

    Public Sub New(name As String, status As Boolean, ByRef button As Object, ByRef tool As ToolStripButton)
        Me.name = name
        Me.status = status
        Me.button = button
        Me.tool = tool
    End Sub
#End Region

#Region "Functions"
    Public Sub SetName(name As String)
        Me.name = name
    End Sub

    Public Function GetName() As String
        Return Me.name
    End Function

    Public Sub SetStatus(status As Boolean)
        Me.status = status
        ' A command can exist without controls; each control is updated only when it has been
        ' supplied.
        If Not IsNothing(Me.button) Then
            If TypeOf (Me.button) Is Elegant.Ui.Button Then 'this if is added for LeftWall command
                Me.button.Selected = status
            Else ' default for DeepCommands
                ' Every button object that is not an Elegant.Ui.Button must expose a Pressed
                ' property, or this late-bound assignment fails at run time.
                Me.button.Pressed = status
            End If
        End If
        If Not IsNothing(tool) Then
            tool.Checked = status
        End If
    End Sub

    Public Function GetStatus() As Boolean
        Return Me.status
    End Function

    Public Sub SetButton(ByRef button As Object)
        Me.button = button
    End Sub

    Public Sub SetTool(ByRef tool As ToolStripButton)
        Me.tool = tool
    End Sub

    Public Overrides Function ToString() As String
        Return name + " " + CStr(status)
    End Function
#End Region

End Class

Public Class DeepCommandManager

    ''' <summary>
    ''' These strings are the keys that the name lookups match with String.Equals, which is
    ''' case-sensitive, so a command is found only if it was registered with exactly this spelling.
    ''' </summary>
    Public Const PUSH_SELECT = "PushSelect"
    Public Const PUSH_DRAW = "PushDraw"
    Public Const PUSH_ERASE = "PushErase"
    Public Const PUSH_SPLIT = "PushSplit"
    Public Const PUSH_ADD_WALL = "PushAddWall"
    Public Const PUSH_ADD_TIEBACK = "PushAddTieback"
    Public Const PUSH_ADD_STRUT = "PushAddStrut"
    Public Const PUSH_ADD_RAKER = "PushAddRaker"
    Public Const PUSH_ADD_SLAB = "PushAddSlab"
    Public Const PUSH_ADD_FIXITY = "PushAddFixity"
    Public Const PUSH_ADD_SPRING = "PushAddSpring"
    Public Const PUSH_ADD_SURCHARGE = "PushAddSurcharge"
    Public Const PUSH_ADD_POINTLOAD = "PushAddPointLoad"
    Public Const PUSH_ADD_WALLSURCHARGE = "PushAddWallSurcharge"
    Public Const PUSH_ADD_WALL_LINELOAD = "PushAddWallLineLoad"
    Public Const PUSH_EXCAVATE = "PushExcavate"
    Public Const PUSH_BACKFILL = "PushBackfill"
    Public Const PUSH_AUTODESIGN = "PushAutodesign"
    Public Const PUSH_AUTODESIGN_GEO = "PushAutoDesignGEO"
    Public Const PUSH_ADD_FOOTING = "PushAddFooting"
    Public Const PUSH_ADD_BUILDING = "PushAddBuilding"
    Public Const PUSH_ADD_PRESCRIBED = "PushAddPrescribed"
    Public Const PUSH_ADD_MOMENT = "PushAddMoment"
    Public Const ZOOM_MOVE_BUTTON = "ZoomMoveButton"
    Public Const PUSH_DESIGN_SUPPORT = "PushDesignSupport"
    Public Const PUSH_DESIGN_WALL = "PushDesignWall"
    Public Const PUSH_ADD_NAIL = "PushAddSoilNail"
    Public Const PUSH_ADD_NAILGROUP = "PushAddSoilNailGroup"
    Public Const PUSH_ADD_LEFTWALL = "PushAddLeftWall"
    Public Const PUSH_ADD_RIGHTWALL = "PushAddRightWall"
    Public Const PUSH_ADD_SLOPERECT = "PushAddSlopeRect"
    Public Const PUSH_ADD_SLOPERADIUS = "PushAddSlopeRadius"
    Public Const PUSH_ADD_SLOPERADIUS_SINGLE = "PushAddSlopeRadiusSingle"
    Public Const PUSH_ADD_SLOPECENTER = "PushAddSlopeCenter"
    Public Const PUSH_DRAW_WATER = "PushDrawWater"
    Public Const PUSH_DRAW_CUSTOMLAYER = "PushDrawCustomLayer"
    Public Const PUSH_DRAW_CUSTOMSLOPE = "PushDrawCustomSlope"
    Public Const PUSH_ADD_SLOPEBLOCK = "PushAddSlopeBlock"
    Public Const PUSH_DRAW_WATERPOREPRESSURELINE = "PushDrawWaterPorePressureLine"
    Public Const PUSH_ADD_WALEBEAM = "PushAddWaleBeam"
    Public Const PUSH_ADD_UNIFORMAREALOAD = "PushAddUniformAreaLoad"
    Public Const PUSH_ADD_SOILREINFORCEMENT = "PushAddSoilReinforcement"
    Public Const PUSH_ADD_SOILREINFORCEMENTGROUP = "PushAddSoilReinforcementGroup"
    Public Const PUSH_ADD_SOILNAILINGFACE = "PushAddSoilNailingFace"
    Public Const PUSH_ADD_MSEWALL = "PushAddMSEWall"
    Public Const PUSH_ADD_PILE = "PushAddPile"
    Public Const PUSH_DRAW_PILECAP = "PushDrawPileCap"

    ''' <summary>
    ''' Shared, so every caller, with or without an instance, works on one registry, and
    ''' registration lasts for the life of the application.
    ''' </summary>
    Private Shared commands As New ArrayList

#Region "Constructors"

    'empty constructor
    Public Sub New()

    End Sub

#End Region

#Region "Functions"
    Public Sub io()
    End Sub
    Public Shared Sub AddCommand(ByRef command As DeepCommand)
        commands.Add(command)
    End Sub

    ''' <summary>
    ''' Clears the flag of every registered command, which also unpresses and unchecks their
    ''' controls through SetStatus.
    ''' </summary>
    Public Shared Sub ResetAllCommand()
        Dim e As System.Collections.IEnumerator = commands.GetEnumerator
        While e.MoveNext
            Dim c As DeepCommand = e.Current
            c.SetStatus(False)
        End While
    End Sub

    Public Shared Function IsActive(name As String) As Boolean
        Dim e As System.Collections.IEnumerator = commands.GetEnumerator
        Dim found As Boolean = False
        ' The loop continues past a match whose status is False. If the same name is registered
        ' twice and a later copy is on, the result is True.
        While (e.MoveNext And Not found)
            Dim c As DeepCommand = e.Current
            If c.GetName.Equals(name) Then
                found = c.GetStatus
            End If
        End While
        Return found
    End Function

    ''' <summary>
    ''' Always resets everything first. With status False nothing is switched back on, so the call
    ''' just clears all commands. Example: PushButton(PUSH_DRAW, True) turns every command off, then
    ''' turns on the first entry named "PushDraw" and stops searching.
    ''' </summary>
    Public Shared Sub PushButton(name As String, status As Boolean)
        ResetAllCommand()
        Dim found As Boolean
        found = False
        If status = True Then
            Dim e As System.Collections.IEnumerator = commands.GetEnumerator
            While (e.MoveNext And Not found)
                Dim c As DeepCommand = e.Current
                If c.GetName.Equals(name) Then
                    found = True
                    c.SetStatus(True)
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as any registered command is on, whatever its name, by calling IsActive
    ''' for each entry's own name.
    ''' </summary>
    Public Shared Function IsDrawButtonPushed() As Boolean
        Dim found As Boolean = False
        Dim e As System.Collections.IEnumerator = commands.GetEnumerator
        While (e.MoveNext And Not found)
            Dim c As DeepCommand = e.Current
            If IsActive(c.GetName) Then
                found = True
            End If
        End While
        Return found

    End Function
#End Region
End Class
