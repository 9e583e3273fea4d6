''' <summary>
''' Holds contact records for companies and people and turns them into nested XML elements and back.
''' CompanyInfo and PersonalContactInfo each own lists of Telephone, EmailInfo and MapAddress
''' objects. On writing, a record opens its own element, writes its scalar fields, and then has each
''' child write itself with a running 1-based ID. On reading, a record is handed the child nodes of
''' its element, clears its lists, and dispatches on each node's LocalName, building a new child
''' object per matching element. Because reading goes by name rather than position, child elements
''' may come in any order.
''' </summary>
Module MOD_ContactInfo
    Public Class CompanyInfo
        Public Name As String
        Public ParentAccount As String
        Public IsActive As Boolean

        ''' <summary>
        ''' Free-form labels; each one is written as its own repeated TAGS element, and duplicates
        ''' are kept as they are.
        ''' </summary>
        Public TAGS As New List(Of String)

        Public Telephone As New List(Of Telephone)
        Public emails As New List(Of EmailInfo)
        Public MyAddress As New List(Of MapAddress)

        Public MAJOR_TYPE As Integer ' THIS IS A INTEGER THAT EXPLAINS THE MAJOR TYPE OF COMPANY
        ' OR MORE SPECIFICALY HOW CAN THE COMPANY BE CLASSIFIED

        Public TYPES As New List(Of Integer)

        ''' <summary>
        ''' Codes for MAJOR_TYPE and the TYPES list; an unset MAJOR_TYPE stays at its Integer
        ''' default of 0, which is TYPE_NotDefined.
        ''' </summary>
        Public Const TYPE_NotDefined As Integer = 0
        Public Const TYPE_GeotechnEngr As Integer = 1
        Public Const TYPE_Owner As Integer = 2
        Public Const TYPE_DrillingContractor As Integer = 3
        Public Const TYPE_Laboratory As Integer = 4
        Public Const TYPE_GeneralContractor As Integer = 5

        Public Const TYPE_PM As Integer = 6
        Public Const TYPE_SUPPLIER As Integer = 7
        Public Const TYPE_OTHER As Integer = 8


        ''' <summary>
        ''' The ID goes out as an attribute, which ReadXML never reads back. Children are written in
        ''' a fixed order: telephones, then addresses, then emails.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("CompanyInfo")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Name", Me.Name)
            x.WriteElementString("ParentAccount", Me.ParentAccount)
            ' The Boolean and Integer values are converted to text here ("True", "3"), which is
            ' the form CBool and CInt in ReadXML expect.
            x.WriteElementString("IsActive", Me.IsActive)
            x.WriteElementString("MAJOR_TYPE", Me.MAJOR_TYPE)

            ' One element per entry, so TYPES {3, 4} becomes two TYPES elements holding "3" and
            ' "4", and reading them back adds 3 and then 4.
            For Each TYP As Integer In Me.TYPES
                x.WriteElementString("TYPES", TYP)
            Next
            For Each s As String In Me.TAGS
                x.WriteElementString("TAGS", s)
            Next
            ' The counter restarts for each list, so the first telephone, the first address and
            ' the first email all get ID 1.
            Dim I As Integer = 0
            For Each T As Telephone In Me.Telephone
                I = I + 1
                T.WriteToXML(x, I)
            Next
            I = 0
            For Each M As MapAddress In Me.MyAddress
                I = I + 1
                M.WriteToXML(x, I)
            Next

            I = 0
            For Each E As EmailInfo In Me.emails
                I = I + 1
                E.WriteToXML(x, I)
            Next

            x.WriteEndElement()

        End Sub


        ''' <summary>
        ''' Expects the child nodes of a CompanyInfo element. Scalar fields are only overwritten
        ''' when their element is present, so a missing Name keeps the previous value.
        ''' </summary>
        Public Sub ReadXML(ByRef xL As System.Xml.XmlNodeList)
            ' The lists are emptied first so that reading into a reused object replaces its
            ' contents rather than appending duplicates.
            Me.TAGS.Clear()
            Me.TYPES.Clear()
            Me.Telephone.Clear()
            Me.emails.Clear()
            Me.MyAddress.Clear()
            ' Nodes with names that aren't listed, including whitespace or comment nodes, fall
            ' through the Select Case and are ignored.
            For Each x As System.Xml.XmlNode In xL
                Dim XNNn As String = x.LocalName
                Select Case XNNn
                    Case "Name"
                        Me.Name = x.InnerText
                    Case "ParentAccount"
                        Me.ParentAccount = x.InnerText
                    Case "IsActive"
                        ' CBool and CInt throw if the text can't be converted, which aborts the
                        ' rest of the read.
                        Me.IsActive = CBool(x.InnerText)
                    Case "MAJOR_TYPE"
                        Me.MAJOR_TYPE = CInt(x.InnerText)
                    Case "TYPES"
                        Me.TYPES.Add(CInt(x.InnerText))
                    Case "TAGS"
                        Dim s As String = x.InnerText
                        Me.TAGS.Add(s)
                    Case "Telephone"
                        Dim nt As New Telephone
                        nt.ReadXML(x.ChildNodes)
                        Me.Telephone.Add(nt)
                    Case "EmailInfo"
                        Dim nt As New EmailInfo
                        nt.ReadXML(x.ChildNodes)
                        Me.emails.Add(nt)
                    Case "MapAddress"
                        Dim nt As New MapAddress
                        ' Unlike Telephone and EmailInfo, MapAddress is handed the element node
                        ' itself and not its ChildNodes.
                        nt.ReadXML(x)
                        Me.MyAddress.Add(nt)
                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Same serialisation pattern as CompanyInfo, with personal name fields in place of the type
    ''' codes. CompanyName is stored as plain text and is not linked to any CompanyInfo object.
    ''' </summary>
    Public Class PersonalContactInfo
        Public FirstName As String
        Public MiddleName As String
        Public LastName As String
        Public Initials As String
        Public CompanyName As String
        Public Title As String ' JOB TITLE
        Public Notes As String

        Public TAGS As New List(Of String)

        Public IsEmployee As Boolean
        Public Telephone As New List(Of Telephone)
        Public emails As New List(Of EmailInfo)
        Public MyAddress As New List(Of MapAddress)

        ''' <summary>
        ''' Writes the element as PersonalContactInfo with the caller's ID, followed by its children
        ''' in the same telephone, address, email order that CompanyInfo uses.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("PersonalContactInfo")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("FirstName", Me.FirstName)
            x.WriteElementString("MiddleName", Me.MiddleName)
            x.WriteElementString("LastName", Me.LastName)
            x.WriteElementString("Initials", Me.Initials)
            x.WriteElementString("CompanyName", Me.CompanyName)
            x.WriteElementString("Title", Me.Title) ' JOB TITLE
            x.WriteElementString("Notes", Me.Notes)
            x.WriteElementString("IsEmployee", Me.IsEmployee)
            For Each s As String In Me.TAGS
                x.WriteElementString("TAGS", s)
            Next
            Dim I As Integer = 0
            For Each T As Telephone In Me.Telephone
                I = I + 1
                T.WriteToXML(x, I)
            Next
            I = 0
            For Each M As MapAddress In Me.MyAddress
                I = I + 1
                M.WriteToXML(x, I)
            Next

            I = 0
            For Each E As EmailInfo In Me.emails
                I = I + 1
                E.WriteToXML(x, I)
            Next

            x.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Clears the four lists but not the string fields, so any element left out keeps its
        ''' earlier value.
        ''' </summary>
        Public Sub ReadXML(ByRef xL As System.Xml.XmlNodeList)
            Me.TAGS.Clear()
            Me.Telephone.Clear()
            Me.emails.Clear()
            Me.MyAddress.Clear()
            For Each x As System.Xml.XmlNode In xL
                Dim XNNn As String = x.LocalName
                Select Case XNNn
                    Case "FirstName"
                        Me.FirstName = x.InnerText
                    Case "MiddleName"
                        Me.MiddleName = x.InnerText
                    Case "LastName"
                        Me.LastName = x.InnerText
                    Case "Initials"
                        Me.Initials = x.InnerText
                    Case "CompanyName"
                        Me.CompanyName = x.InnerText
                    Case "Title" ' JOB TITLE
                        Me.Title = x.InnerText
                    Case "Notes"
                        Me.Notes = x.InnerText
                    Case "IsEmployee"
                        Me.IsEmployee = CBool(x.InnerText)
                    Case "TAGS"
                        Dim s As String = x.InnerText
                        Me.TAGS.Add(s)
                    Case "Telephone"
                        Dim nt As New Telephone
                        nt.ReadXML(x.ChildNodes)
                        Me.Telephone.Add(nt)
                    Case "EmailInfo"
                        Dim nt As New EmailInfo
                        nt.ReadXML(x.ChildNodes)
                        Me.emails.Add(nt)
                    Case "MapAddress"
                        Dim nt As New MapAddress
                        nt.ReadXML(x)
                        Me.MyAddress.Add(nt)
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Has no lists, so its ReadXML just overwrites whichever fields it finds.
    ''' </summary>
    Public Class Telephone
        Public Number As String
        Public Country As String
        Public Type As Integer
        Public IsPreferred As Boolean
        Public OtherDescribe As String ' WITH THIS VARIABLE WE CAN DESCRIBE THE KIND OF TELEPHONE I.E OFFICE, ENGINEER1 ETC.

        ''' <summary>
        ''' These are the values stored in Type; a new Telephone defaults to 0, which is
        ''' TYPE_LandLine.
        ''' </summary>
        Public Const TYPE_LandLine As Integer = 0
        Public Const TYPE_Mobile As Integer = 1
        Public Const TYPE_Work As Integer = 2
        Public Const TYPE_Home As Integer = 3
        Public Const TYPE_Fax As Integer = 4
        Public Const TYPE_Other As Integer = 5
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The ID arrives from the owner's loop as an Integer and is converted to its text form,
        ''' such as "2", when it is passed in as a String.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("Telephone")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Number", Me.Number)
            x.WriteElementString("Country", Me.Country)
            x.WriteElementString("Type", Me.Type)
            x.WriteElementString("IsPreferred", Me.IsPreferred)
            x.WriteElementString("OtherDescribe", Me.OtherDescribe)
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Gets the child nodes of a Telephone element. The ID attribute isn't among them, so it is
        ''' lost on reading.
        ''' </summary>
        Public Sub ReadXML(ByRef xL As System.Xml.XmlNodeList)
            For Each x As System.Xml.XmlNode In xL
                Dim XNNn As String = x.LocalName
                Select Case XNNn
                    Case "Number"
                        Me.Number = x.InnerText
                    Case "Country"
                        Me.Country = x.InnerText
                    Case "Type"
                        Me.Type = CInt(x.InnerText)
                    Case "IsPreferred"
                        Me.IsPreferred = CBool(x.InnerText)
                    Case "OtherDescribe"
                        Me.OtherDescribe = x.InnerText
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Serialised in the same way as Telephone, but the address is written under the element name
    ''' "Email" even though the field is named email.
    ''' </summary>
    Public Class EmailInfo
        Public email As String
        Public Type As Integer
        Public OtherDescribe As String
        Public IsPreferred As Boolean

        ''' <summary>
        ''' These are instance fields rather than constants, and WriteToXML does not write them, so
        ''' they always come back as 0, 1 and 2 on a fresh object.
        ''' </summary>
        Public Type_Work As Integer = 0
        Public Type_Home As Integer = 1
        Public Type_Other As Integer = 2

        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("EmailInfo")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Email", Me.email)
            x.WriteElementString("Type", Me.Type)
            x.WriteElementString("IsPreferred", Me.IsPreferred)
            x.WriteElementString("OtherDescribe", Me.OtherDescribe)
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The element names matched here must agree exactly with those written by WriteToXML,
        ''' "Email" included; a name that doesn't match leaves its field unset.
        ''' </summary>
        Public Sub ReadXML(ByRef xL As System.Xml.XmlNodeList)
            For Each x As System.Xml.XmlNode In xL
                Dim XNNn As String = x.LocalName
                Select Case XNNn
                    Case "Email"
                        Me.email = x.InnerText
                    Case "Type"
                        Me.Type = CInt(x.InnerText)
                    Case "IsPreferred"
                        Me.IsPreferred = CBool(x.InnerText)
                    Case "OtherDescribe"
                        Me.OtherDescribe = x.InnerText
                End Select
            Next
        End Sub
    End Class
End Module
