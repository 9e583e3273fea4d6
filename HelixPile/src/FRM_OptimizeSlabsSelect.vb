''' <summary>
''' Lets the engineer pick one of the options an optimization found (sections, reinforcement
''' layouts, support configurations). Shows itself from the constructor. MyVAL is the position of
''' the choice in the list passed in (MyVAL2 for the second list), -1 when the dialog was
''' dismissed; GetValsB is True after OK.
''' </summary>
Public Class FRM_OptimizeSlabsSelect
    Public MyVAL As Integer = -1
    Public MyVAL2 As Integer = -1
    Public GetValsB As Boolean
    ''' <summary>Index of the item being designed, as passed by the caller.</summary>
    Public ItemIndex As Integer = -1

    ''' <summary>Sorted candidates: indices, sorting values and their descriptions (same order).</summary>
    Public Sub New(ByRef Indexes() As Integer, ByRef Values() As Double, ByRef Texts() As String)
        Me.New(Indexes, Values, Texts, -1, "Select one of the acceptable options (sorted, best first):")
    End Sub

    Public Sub New(ByRef Indexes() As Integer, ByRef Values() As Double, ByRef Texts() As String, ByRef MyIndex As Integer, ByVal Describe As String)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        ItemIndex = MyIndex
        Dim L As New List(Of String)
        If Texts IsNot Nothing Then
            For i As Integer = 0 To Texts.GetUpperBound(0)
                Dim S As String = Texts(i)
                If S Is Nothing AndAlso Values IsNot Nothing AndAlso i <= Values.GetUpperBound(0) Then S = CStr(Values(i))
                L.Add(S)
            Next
        End If
        Setup(Describe, "Optimization: select option", L.ToArray(), 0, Nothing, "", 0)
    End Sub

    Public Sub New(ByRef Options() As String, ByVal Describe As String, ByVal Title As String)
        Me.New(Options, Describe, Title, 0)
    End Sub

    Public Sub New(ByRef Options() As String, ByVal Describe As String, ByVal Title As String, ByVal Suggested As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        Setup(Describe, Title, Options, Suggested, Nothing, "", 0)
    End Sub

    ''' <summary>Two independent lists, e.g. top and bottom reinforcement.</summary>
    Public Sub New(ByRef Options1() As String, ByVal Describe As String, ByVal Header1 As String, ByVal Suggested1 As Integer,
                   ByRef Options2() As String, ByVal Header2 As String, ByVal Suggested2 As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        Setup(Describe, "Optimization: select reinforcement", Options1, Suggested1, Options2, Header2, Suggested2, Header1)
    End Sub

    Private Sub Setup(ByVal Describe As String, ByVal Title As String, ByVal L1() As String, ByVal S1 As Integer,
                      ByVal L2() As String, ByVal Header2 As String, ByVal S2 As Integer, Optional ByVal Header1 As String = "")
        If Title IsNot Nothing AndAlso Title.Trim <> "" Then Me.Text = Title
        LAB_Describe.Text = Describe
        LAB_List1.Text = Header1
        Fill(LST_Options, L1, S1)
        If L2 Is Nothing Then
            ' One list: it takes the room of both.
            LAB_List2.Visible = False : LST_Options2.Visible = False
            LST_Options.Height = LST_Options2.Bottom - LST_Options.Top
        Else
            LAB_List2.Text = Header2
            Fill(LST_Options2, L2, S2)
        End If
        Me.ShowDialog()
    End Sub

    Private Sub Fill(ByVal LB As ListBox, ByVal L() As String, ByVal S As Integer)
        If L IsNot Nothing Then
            For Each T In L
                LB.Items.Add(If(T, ""))
            Next
        End If
        If LB.Items.Count > 0 Then LB.SelectedIndex = Math.Max(0, Math.Min(S, LB.Items.Count - 1))
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click, LST_Options.DoubleClick
        MyVAL = LST_Options.SelectedIndex
        If LST_Options2.Visible Then MyVAL2 = LST_Options2.SelectedIndex
        GetValsB = (MyVAL >= 0 Or MyVAL2 >= 0)
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        MyVAL = -1 : MyVAL2 = -1
        Me.Hide()
    End Sub
End Class
