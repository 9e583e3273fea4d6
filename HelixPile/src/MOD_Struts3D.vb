' Holds the strut record shared by struts, rakers, splays, strut-to-strut links, wale-to-wall
' spacers and deck beams, along with a routine that deletes one from a list. Deleting removes the
' item by index, asks the project to drop dependent splays and strut-to-strut links tied to its
' tag, then optionally regenerates steel connections and refreshes the 3D model, in that order.
' Per-stage activity sits in the IsActive array, indexed by stage number, while each
' StageProperties entry carries its own stage number MyN. The stage add, insert and delete methods
' keep the array and those MyN values in step, and their shared overloads apply one change to
' every strut in a list. Tags take the form "STR3DD_" plus a counter that SetTag advances.
Partial Module MOD_Struts3D
    Public Sub Delete_Strut3D(ByRef A3D As List(Of Strut3DD), ByRef n As Integer, ByVal OptionUpdate3DmodelDX As Boolean, ByRef P3 As Project3D_Deep, Optional ByVal RegenSteelConnect As Boolean = True)
        Try
            ' The tag must be read before RemoveAt, because the item is gone afterwards and the
            ' cleanup below needs it. An invalid n or any error in the cleanup is swallowed
            ' silently.
            Dim StrutTag As String = A3D(n).Tag
            A3D.RemoveAt(n)
            P3.RemoveNonConnectedStrutSplaysAndStrutsToStruts(StrutTag)
        Catch ex As Exception
        End Try
        ' Regeneration and the model update still run even when the removal above failed.
        If RegenSteelConnect Then
            MOD_SteelConnectionInstance.SteelConnectionGenerator.RegenAll(False, P3)
        End If
        If OptionUpdate3DmodelDX Then
            P3.UpdateSupportsInModel(False)
        End If
    End Sub

    Partial Public Class Strut3DD
        Public Name As String           'DESCRIZIONE BREVE
        '***********************************************************

        Public SP_Index As Integer
        Public StrutSectionType As Integer
        Public IsConcrete As Boolean
        Public HYDcomponents As New List(Of HYDstrutComponent)

        '*****************
        'ANCHOR POINT 1
        '*****************
        Public N1 As Integer
        Public UseWaleN1 As Boolean
        Public WL1_Index As Integer
        Public WL1_TAG As String
        Public OFFset1 As Double
        '*****************
        'ANCHOR POINT 2
        '*****************
        Public N2 As Integer
        Public UseWaleN2 As Boolean
        Public WL2_Index As Integer
        Public WL2_TAG As String
        Public OFFset2 As Double
        '*****************
        Public UserActive As Boolean
        ''' <summary>
        ''' One Boolean per construction stage, with the upper bound as the last stage index.
        ''' AddStage, InsertStage and DeleteStage resize it, and SupportIsActive is asked per stage
        ''' before drawing.
        ''' </summary>
        Public IsActive() As Boolean
        Public GenMultiple As Boolean
        Public S As Double  'passo
        '*****************
        Public GENERALTYPE As Integer
        Public Const GENERALTYPE_STRUT As Integer = 0
        Public Const GENERALTYPE_RAKER As Integer = 1
        Public Const GENERALTYPE_SPLAY As Integer = 2
        Public Const GENERALTYPE_STRUT_TO_STRUT As Integer = 3
        Public Const GENERALTYPE_WALE_TO_WALL_SPACER As Integer = 4 'controreggiastra di minipali
        Public Const GENERALTYPE_DECK_BEAM As Integer = 5
        Public AngleZ As Double 'angolo nel piano verticale  zenitale, da orizzontale
        Public AngleXY As Double  'angolo nel piano Orizzonatle, da direzione delle reggi
        Public UseCustomL As Boolean
        Public Luser As Double
        ''' <summary>
        ''' Created lazily with zero arguments by DrawPlan when still Nothing.
        ''' </summary>
        Public DetectPath As DetectionPath
        Public MySupport As MOD_Supports.Support
        '*****distribuzione carichi lungo asse puntone
        Public LengthPTS As New List(Of MOD_StrutLengthPoint.StrutLengthPoint)

        'questo TAG riferito alla posizione di un Giunto o altro Connettore , verso cui è rivolto il centoine strettamente come vettore direzionale (non importa dove sia il Syle center di partenza)
        Public Tag As String

        ''' <summary>
        ''' These connection tags default to "-1" rather than Nothing, so comparisons against them
        ''' do not meet a null reference.
        ''' </summary>
        Public AttachedStartPlateTag As String = "-1"
        Public AttachedEndPlateTag As String = "-1"
        Public EndConnectionItemTag As String = "-1"
        Public OffsetFromEnd As Boolean
        Public ConnectEndItemType As Integer = 0
        Public StartConnectionItemTag As String = "-1"
        Public OffsetStartFromEnd As Boolean
        Public ConnectStartItemType As Integer = 0
        Public TimeLineActiveState As Integer = 0
        Public PT As New List(Of NODE)


        '******************************
        '****PER ALTRO SOFTWARE FEM****
        '******************************
        Public THETAWL1 As Double 'angoli azimuthali che posizionano il puntone rispetto ad una verticale nel piano di interfaccia con la parete
        Public THETAWL2 As Double


        '******************************************
        Public StageProperties As New List(Of SupportStageProperties)
        ''' <summary>
        ''' Leaves Tag as a single space. CloneList relies on CopyTo to supply the real tag
        ''' afterwards.
        ''' </summary>
        Public Sub New()
            Me.Name = " "
            Me.Tag = " "
        End Sub
        Public StartConnectionFixity As Integer = 0
        Public EndConnectionFixity As Integer = 0
        Public Const Fixity_Pin As Integer = 0
        Public Const Fixity_Fixed As Integer = 1
        Public Const conn_Beam As Integer = 0
        Public Const conn_shell As Integer = 1
        Public Const conn_volume As Integer = 2
        Public Const conn_soil As Integer = 3
        Public Const conn_Fixed As Integer = 4
        Public Const conn_Free As Integer = 5


        ''' <summary>
        ''' SetTag receives the project counter by reference, so the project's next strut number is
        ''' advanced when a tag is set.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean, ByRef P3 As Project3D_Deep)
            Me.Name = " "
            Me.Tag = " "
            If OptionSetTag Then
                SetTag(P3.CounterNextStrut3D)
            End If
        End Sub

        ''' <summary>
        ''' Same as above, but the caller's own counter variable is incremented instead of the
        ''' project's.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean, ByRef nextTag As Integer)
            Me.Name = " "
            Me.Tag = " "
            If OptionSetTag Then
                SetTag(nextTag)
            End If
        End Sub
        ''' <summary>
        ''' On Error Resume Next means a failing assignment is skipped and copying carries on, so a
        ''' partial copy is possible. PT, MySupport, DetectPath, MyConnect-independent fields such
        ''' as THETAWL1 and THETAWL2 are not copied at all.
        ''' </summary>
        Public Sub CopyTo(ByRef S2 As Strut3DD, ByVal OptionCopyTag As Boolean)
            On Error Resume Next

            S2.Name = Me.Name
            If OptionCopyTag Then
                S2.Tag = Me.Tag
            End If

            S2.SP_Index = Me.SP_Index
            S2.IsConcrete = Me.IsConcrete
            S2.StrutSectionType = Me.StrutSectionType
            S2.StartConnectionItemTag = Me.StartConnectionItemTag
            S2.EndConnectionItemTag = Me.EndConnectionItemTag
            S2.OffsetFromEnd = Me.OffsetFromEnd
            S2.OffsetStartFromEnd = Me.OffsetStartFromEnd
            S2.N1 = Me.N1
            S2.UseWaleN1 = Me.UseWaleN1
            S2.WL1_Index = Me.WL1_Index
            S2.OFFset1 = Me.OFFset1
            S2.N2 = Me.N2
            S2.UseWaleN2 = Me.UseWaleN2
            S2.WL2_Index = Me.WL2_Index
            S2.OFFset2 = Me.OFFset2
            S2.UserActive = Me.UserActive
            Array_Copy(Me.IsActive, S2.IsActive, -1)
            S2.GenMultiple = Me.GenMultiple
            S2.S = Me.S
            S2.GENERALTYPE = Me.GENERALTYPE
            S2.AngleZ = Me.AngleZ
            S2.AngleXY = Me.AngleXY
            S2.UseCustomL = Me.UseCustomL
            S2.Luser = Me.Luser
            ' Clear followed by AddRange keeps the target's own list objects but fills them with
            ' the same element objects as the source, so editing an element affects both struts.
            S2.HYDcomponents.Clear()
            S2.HYDcomponents.AddRange(Me.HYDcomponents)
            S2.LengthPTS.Clear()
            S2.LengthPTS.AddRange(Me.LengthPTS)

            S2.AttachedEndPlateTag = Me.AttachedEndPlateTag
            S2.AttachedStartPlateTag = Me.AttachedStartPlateTag
            S2.TimeLineActiveState = Me.TimeLineActiveState
            S2.WL1_TAG = Me.WL1_TAG
            S2.WL2_TAG = Me.WL2_TAG
            S2.ConnectEndItemType = Me.ConnectEndItemType


            ' Unlike the lists above, each stage property is cloned, so stage edits on the copy
            ' leave the source untouched.
            S2.StageProperties.Clear()
            For Each SP In Me.StageProperties
                S2.StageProperties.Add(SP.Clone)
            Next

            S2.ConnectStartItemType = Me.ConnectStartItemType
            S2.z1 = Me.z1
            S2.z2 = Me.z2
            S2.MyConnect = ElementConnector.CloneList(Me.MyConnect)
            S2.StartConnectionFixity = Me.StartConnectionFixity
            S2.EndConnectionFixity = Me.EndConnectionFixity
        End Sub

        ''' <summary>
        ''' Tags are copied as well, so every clone carries the same tag as its original. This suits
        ''' snapshots and undo better than adding new struts to the same project.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of Strut3DD)) As List(Of Strut3DD)
            Dim r As New List(Of Strut3DD)
            Dim Tmp As Strut3DD
            For Each oOBJ As Strut3DD In L
                Tmp = New Strut3DD()
                oOBJ.CopyTo(Tmp, True)
                r.Add(Tmp)
            Next
            Return r
        End Function
        ''' <summary>
        ''' Grows IsActive to nSTMAX, and new stages inherit the last existing state. Example:
        ''' {False, True, True} with nSTMAX 4 becomes {False, True, True, True, True}. If the array
        ''' was empty (upper bound -1), new entries stay False. A smaller nSTMAX truncates the array
        ''' through ReDim Preserve.
        ''' </summary>
        Public Sub AddStage(ByRef nSTMAX As Integer)
            Dim i As Integer = Me.IsActive.GetUpperBound(0)
            ReDim Preserve Me.IsActive(nSTMAX)
            If i >= 0 Then
                For X = i + 1 To nSTMAX
                    Me.IsActive(X) = Me.IsActive(i)
                Next
            Else

            End If
        End Sub
        Public Shared Sub AddStage(ByRef nSTMAX As Integer, ByRef L As List(Of Strut3DD))
            If L Is Nothing Then Exit Sub
            For Each oSTR As Strut3DD In L
                oSTR.AddStage(nSTMAX)
            Next
        End Sub
        ''' <summary>
        ''' Refuses to delete when only one stage exists (upper bound 0) or when MyN is out of
        ''' range. Otherwise it removes that stage and renumbers stage properties to match. Example:
        ''' deleting stage 2 drops properties with MyN 2 and turns MyN 4 into 3.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            Dim imax As Integer = Me.IsActive.GetUpperBound(0)
            If imax = 0 Then
                Exit Sub
            End If
            If MyN < 0 Or MyN > imax Then
                Exit Sub
            End If
            Array_RemoveItem(Me.IsActive, MyN)
            ' Walks backwards so that RemoveAt does not shift unvisited items and cause one to be
            ' skipped.
            For i As Integer = Me.StageProperties.Count - 1 To 0 Step -1
                If Me.StageProperties(i).MyN = MyN Then
                    Me.StageProperties.RemoveAt(i)
                ElseIf Me.StageProperties(i).MyN > MyN Then
                    Me.StageProperties(i).MyN -= 1
                Else

                End If
            Next
        End Sub
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef L As List(Of Strut3DD))
            If L Is Nothing Then Exit Sub
            For Each oSTR As Strut3DD In L
                oSTR.DeleteStage(MyN)
            Next
        End Sub
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer, ByRef L As List(Of Strut3DD))
            If L Is Nothing Then Exit Sub
            For Each oSTR As Strut3DD In L
                oSTR.InsertStage(MyN, nSTMAX)
            Next
        End Sub

        ''' <summary>
        ''' Pads IsActive up to nSTMAX first, then duplicates the state at position MyN into a new
        ''' slot at MyN, so the inserted stage starts with the same activity as the stage it
        ''' displaces. Stage properties at MyN or later move up one. Example: MyN 1 turns property
        ''' stages 1 and 3 into 2 and 4. MyN must already be a valid index, or reading IsActive(MyN)
        ''' fails.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer)
            Dim imax As Integer = Me.IsActive.GetUpperBound(0)
            If imax < nSTMAX Then
                For i As Integer = imax + 1 To nSTMAX
                    ' The first call already grows the array to nSTMAX. Later iterations find the
                    ' upper bound equal to nSTMAX and change nothing.
                    Me.AddStage(nSTMAX)
                Next
            End If
            Array_InsertPoint(Me.IsActive, Me.IsActive(MyN), MyN)

            For Each oSTG As SupportStageProperties In Me.StageProperties
                If oSTG.MyN >= MyN Then
                    oSTG.MyN += 1
                End If
            Next
        End Sub


        ''' <summary>
        ''' Example: NextTag 7 gives Tag "STR3DD_7" and leaves NextTag at 8 for the caller, which
        ''' keeps tags unique only while every new strut draws from the same counter.
        ''' </summary>
        Public Sub SetTag(ByRef NextTag As Integer)
            Tag = "STR3DD_" & NextTag
            NextTag += 1
        End Sub
        Public z1 As Double = 0R
        Public z2 As Double = 0R
        Public MyConnect As New List(Of ElementConnector)
        Public Shared CONNECT_DEFAULT As Integer = 0
        Public Shared CONNECT_SLAB3D As Integer = 1
        Public Shared CONNECT_WALLSEGMENT As Integer = 2
        Public Shared CONNECT_WALLITEM As Integer = 3
        ''' <summary>
        ''' Draws nothing when SupportIsActive reports the strut inactive at stage MyN. Otherwise it
        ''' hands drawing to DrawPlan_3DStrut using the project's node list P3.NODES and tempBETA as
        ''' the rotation angle.
        ''' </summary>
        Public Sub DrawPlan(ByRef MyN As Integer, _
                                ByRef tempBETA As Double, _
                                ByRef g As Graphics, _
                                ByRef NN As List(Of NODE), _
                                ByRef MyG As GraphSetting, _
                                ByRef MyI As ProjectInformation, _
                                ByRef MyHeight As Integer, _
                                ByRef MyWidth As Integer, _
                                ByRef Xo As Double, _
                                ByRef Yo As Double, _
                                ByRef SCLP As Double, _
                                ByRef SCL As Double, _
                                 ByRef BETA As Double, _
                                  ByRef C_Off As Double, _
                                   ByRef AutoC_off As Boolean, _
                                    ByRef WLS As List(Of MOD_Wales3D.WaleSegment), _
                                    ByRef WP As List(Of WallPerimeter), _
                                    ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D), _
                                    ByRef NV As List(Of Mod_Math.NODE_VAR), _
                                   ByRef MyDrawResults() As Boolean, _
                                   ByRef OptDrawBlackWhite As Boolean, _
                                   ByRef OptShowName As Boolean, _
                                   ByRef OptShowSTRsection As Boolean, _
                                   ByRef P3 As Project3D_Deep)

            If Me.SupportIsActive(MyN, WP, WLS, P3.DesignSections) = False Then Exit Sub

            ' Gives DrawPlan_3DStrut an existing DetectionPath object instead of Nothing.
            If DetectPath Is Nothing Then
                DetectPath = New DetectionPath(0, 0, 0, 0)
            End If

            DrawPlan_3DStrut(g, _
                            P3.NODES _
                            , MyG _
                            , MyI _
                            , MyHeight _
                            , MyWidth _
                            , Xo, Yo, SCLP, SCL, _
                            tempBETA, 0, True, WLS, MyN, MyDrawResults, OptDrawBlackWhite, OptShowName, WP, OptShowSTRsection, P3)


        End Sub
    End Class

End Module
