' Holds the settings of one drawing template: paper size and margins, viewport rectangle, scale,
' and optional scale and page-counter labels with their positions and font sizes. An instance can
' be copied with clone or summarised as text. exportXML writes it to an XML file, first renaming
' any existing file to a ".bak" copy. importFromXML reads a file back into a new instance instead
' of filling the current one.
Namespace CalnotoCad
Public Class templateSettings

    ''' <summary>
    ''' These constants name the values stored in type; new instances start as TEMPLATE_TYPE_FULL.
    ''' </summary>
    Public Const TEMPLATE_TYPE_ONLEFTSIDE As Integer = 0
    Public Const TEMPLATE_TYPE_ONRIGHTSIDE As Integer = 1
    Public Const TEMPLATE_TYPE_FULL As Integer = 2

    Public Property name As String

    Public Property assosiatedFilename As String

    Public Property layoutUsed As String = "Model"
    Public Property createdWithVersion As Integer
    Public Property isModelSpaceTemplate As Boolean = True

    Public Property creationUnits As Integer

    Public Property type As Integer = TEMPLATE_TYPE_FULL

    Public Property viewportLeft As Double
    Public Property viewportBottom As Double
    Public Property viewportWidth As Double
    Public Property viewportHeight As Double

    Public Property nominalScale As Double

    Public Property paperToRealRatio As Double = 1
    Public Property paperWidth As Double = 40
    Public Property paperHeight As Double = 30
    Public Property paperMarginX As Double = 0.5
    Public Property paperMarginY As Double = 0.5


    'label scale
    Public Property labelScaleUse As Boolean = False
    Public Property labelScalePosX As Double
    Public Property labelScalePosY As Double
    Public Property labelScaleFontSize As Double = 0.3


    'label page counter
    Public Property labelPageCounterUse As Boolean = False
    Public Property labelPageCounterPosX As Double
    Public Property labelPageCounterPosY As Double
    Public Property labelPageCounterFontSize As Double = 0.3


    Friend Function getInfoText() As String
        Return " Name: " & name & vbNewLine &
               " Filename: " & assosiatedFilename & vbNewLine
    End Function

    Friend Function clone() As templateSettings
        ' MemberwiseClone copies each field value; every field is a string or a value type, so the
        ' copy shares no mutable state with the original.
        Return CType(Me.MemberwiseClone, templateSettings)
    End Function

#Region "serialization"

#Disable Warning BC42016 ' Συμβατότητα μεταξύ γλωσσών
    Friend Function exportXML(filename As String) As Boolean


        Try


            If System.IO.File.Exists(filename) Then

                ' Any older backup is deleted first because File.Move throws when the destination
                ' already exists.
                If System.IO.File.Exists(filename & ".bak") Then System.IO.File.Delete(filename & ".bak")
                System.IO.File.Move(filename, filename & ".bak")

            End If

            Dim AXml As New System.Xml.Serialization.XmlSerializer(Me.GetType())
            Dim AWriter As New System.IO.StreamWriter(filename)
            ' XmlSerializer writes the public read/write properties, so the constants are not
            ' stored in the file.
            AXml.Serialize(AWriter, Me)
            AWriter.Close()

            Return True

        Catch ex As Exception


            ' An exception from the backup step or from the write ends here and gives False with
            ' no detail.
            Return False

        End Try
    End Function

    Friend Function importFromXML(filename As String) As templateSettings


        Try


            ' Me supplies only the type, and Me itself is left unchanged. Properties absent from
            ' the XML keep the defaults from their initializers.
            Dim AXml As New System.Xml.Serialization.XmlSerializer(Me.GetType())
            Dim Res As templateSettings
            Using AReader As New System.IO.StreamReader(filename)

                Res = CType(AXml.Deserialize(AReader), templateSettings)
            End Using

            Return Res


        Catch ex As Exception

            ' A missing file, malformed XML or a wrong root element all give Nothing, so callers
            ' must check the result.
            Return Nothing

        End Try

    End Function
#Enable Warning BC42016 ' Συμβατότητα μεταξύ γλωσσών

#End Region


End Class
End Namespace
