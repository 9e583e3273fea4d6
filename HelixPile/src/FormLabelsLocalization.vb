''' <summary>
''' Plain holder for the localized strings of one form control: its name, type, tag, text and
''' description, plus screen-tip caption and description. Every field starts as an empty string, so
''' a property that was never set reads as "" rather than Nothing. Instances are built and stored by
''' FormLabelsLocalizationSet, keyed on ControlName.
''' </summary>
Public Class FormLabelsLocalization
    Private _name As String = ""
    Private _type As String = ""
    Private _tag As String = ""
    Private _text As String = ""
    Private _description As String = ""
    ''' <summary>
    ''' Filled only by the seven-argument AddControl; entries made with the five-argument overload
    ''' keep "" here and in the tip description.
    ''' </summary>
    Private _tipCaption As String = ""
    Private _tipDescription As String = ""

    Public Property ControlName As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    Public Property ControlType As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property

    Public Property ControlTag As String
        Get
            Return _tag
        End Get
        Set(value As String)
            _tag = value
        End Set
    End Property

    Public Property ControlText As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
        End Set
    End Property
    Public Property ControlDescription As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

    'for Elegant.Ui.ToggleButton
    Public Property ControlTipCaption As String
        Get
            Return _tipCaption
        End Get
        Set(value As String)
            _tipCaption = value
        End Set
    End Property

    'for Elegant.Ui.ToggleButton
    Public Property ControlTipDescription As String
        Get
            Return _tipDescription
        End Get
        Set(value As String)
            _tipDescription = value
        End Set
    End Property
End Class
