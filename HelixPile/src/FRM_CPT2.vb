''' <summary>
''' The CPT log form under the name the localization export uses: the same screen as FRM_CPT,
''' registered as its own form in the language file.
''' </summary>
Public Class FRM_CPT2
    Inherits FRM_CPT

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        MyBase.New(xDoc, node)
    End Sub
End Class
