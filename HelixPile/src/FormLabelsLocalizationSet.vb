' Holds the localization entries of one form, keyed by control name, together with the form's
' title. Each AddControl call builds a new FormLabelsLocalization and stores it under its name. A
' later call with the same name replaces the earlier entry, so the last one wins. Lookups return
' Nothing for an unknown name rather than throwing. The Dictionary uses the default string
' comparer, so names are matched case-sensitively.
Imports System.Collections.Generic

Public Class FormLabelsLocalizationSet
    Private _formName As String
    Private _formTitle As String
    Private _formLabelsSet As Dictionary(Of String, FormLabelsLocalization)

    Public Sub New(ByVal formName As String)
        _formName = formName
        ' The dictionary is created here, so the set is usable as soon as it is constructed.
        _formLabelsSet = New Dictionary(Of String, FormLabelsLocalization)
    End Sub

    Public Sub AddControl(ByVal controlName As String, ByVal controlType As String, ByVal controlText As String, ByVal controlDescription As String, ByVal controlTag As String)
        Dim controlFormLabel As New FormLabelsLocalization()
        controlFormLabel.ControlName = controlName
        controlFormLabel.ControlType = controlType
        controlFormLabel.ControlText = controlText
        controlFormLabel.ControlDescription = controlDescription
        controlFormLabel.ControlTag = controlTag
        ' Assigning through the indexer replaces an existing entry; Dictionary.Add would throw on
        ' a duplicate key.
        If _formLabelsSet.ContainsKey(controlName) Then
            _formLabelsSet(controlName) = controlFormLabel
        Else
            _formLabelsSet.Add(controlName, controlFormLabel)
        End If
    End Sub
    ''' <summary>
    ''' Same as the five-argument overload, but also stores the screen-tip caption and description.
    ''' Replacing a name made with the other overload discards nothing useful, because that entry
    ''' held "" for both tips.
    ''' </summary>
    Public Sub AddControl(ByVal controlName As String, ByVal controlType As String, ByVal controlText As String, ByVal controlDescription As String, ByVal controlTag As String, ByVal screenTipCaption As String, ByVal screenTipDescription As String)
        Dim controlFormLabel As New FormLabelsLocalization()
        controlFormLabel.ControlName = controlName
        controlFormLabel.ControlType = controlType
        controlFormLabel.ControlText = controlText
        controlFormLabel.ControlDescription = controlDescription
        controlFormLabel.ControlTag = controlTag
        controlFormLabel.ControlTipCaption = screenTipCaption
        controlFormLabel.ControlTipDescription = screenTipDescription
        If _formLabelsSet.ContainsKey(controlName) Then
            _formLabelsSet(controlName) = controlFormLabel
        Else
            _formLabelsSet.Add(controlName, controlFormLabel)
        End If
    End Sub


    ''' <summary>
    ''' Returns Nothing when the name is absent, so callers must check before using the result. A
    ''' Nothing name makes ContainsKey throw ArgumentNullException.
    ''' </summary>
    Public Function GetFormLabelsLocalizationByName(ByVal controlName As String) As FormLabelsLocalization
        If _formLabelsSet.ContainsKey(controlName) Then
            Return _formLabelsSet(controlName)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Stays Nothing until it is assigned, because the constructor sets only the form name.
    ''' </summary>
    Public Property FormTitle As String
        Get
            Return _formTitle
        End Get
        Set(value As String)
            _formTitle = Value
        End Set
    End Property
End Class
