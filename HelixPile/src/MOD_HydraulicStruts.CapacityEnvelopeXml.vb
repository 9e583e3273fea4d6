' Converts strut data to and from XML and declares the plain structures being converted. Each
' reader walks a node list and assigns every child's InnerText to the field matching its local
' name. Those assignments rely on implicit VB conversion from String to Double, Integer or
' Boolean. Unknown element names are ignored, and absent ones leave fields unchanged. The profile
' list writer emits a container tagged ID "list" with one indexed child per profile; the list
' reader clears its target and rebuilds it from children named StrutCapacityEnvelopeProfile, so
' writer and reader element names must stay in step.
Partial Module MOD_HydraulicStruts
    Partial Public Class HydraulicStrut


        ''' <summary>
        ''' p is ByRef because StrutTransition is a structure; passed ByVal, every assignment below
        ''' would change only a local copy and the caller would see nothing. Text that cannot
        ''' convert to the field's type, such as "abc" for L, throws during assignment.
        ''' </summary>
        Public Shared Sub ReadStrutTransitionXML(ByRef wn As Xml.XmlNodeList, ByRef p As StrutTransition)
            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "ID" : p.ID = w.InnerText
                    Case "ShapeType" : p.ShapeType = w.InnerText
                    Case "L" : p.L = w.InnerText

                    Case "Dstart" : p.Dstart = w.InnerText
                    Case "Dend" : p.Dend = w.InnerText
                    Case "Bstart" : p.Bstart = w.InnerText
                    Case "Bend" : p.Bend = w.InnerText


                    Case "ConnectionFlangeStart" : p.ConnectionFlangeStart = w.InnerText
                    Case "ConnectionFlangeEnd" : p.ConnectionFlangeEnd = w.InnerText
                    Case "tFlanges" : p.tFlanges = w.InnerText
                    Case "t" : p.t = w.InnerText


                    Case "HasStiffenersStart" : p.HasStiffenersStart = w.InnerText
                    Case "HasStiffenersEnd" : p.HasStiffenersEnd = w.InnerText
                    Case "StiffennersConnect" : p.StiffennersConnect = w.InnerText
                    Case "Lstiff1" : p.Lstiff1 = w.InnerText
                    Case "Lstiff2" : p.Lstiff2 = w.InnerText
                    Case "Dstiff1" : p.Dstiff1 = w.InnerText
                    Case "Dstiff2" : p.Dstiff2 = w.InnerText
                    Case "Tstiff" : p.Tstiff = w.InnerText
                    Case "Nstiffeners" : p.Nstiffeners = w.InnerText
                    Case "Nitems" : p.Nitems = w.InnerText

                    Case "Offset" : p.Offset = w.InnerText

                End Select
            Next
        End Sub
        Public Shared Sub WriteStrutCapacityEnvelopeProfilesToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef p As List(Of StrutCapacityEnvelopeProfile))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            ' Starting at -1 and incrementing before the write makes the first profile's ID "0",
            ' so three profiles get IDs 0, 1 and 2.
            Dim cnt As Integer = -1


            For Each pr In p
                cnt += 1
                WriteStrutCapacityEnvelopeProfileToXML(wn, "StrutCapacityEnvelopeProfile", pr, cnt)
            Next


            wn.WriteEndElement()
        End Sub
        Public Shared Sub ReadStrutCapacityEnvelopeProfilesXML(ByRef wn As Xml.XmlNodeList, ByRef p As List(Of StrutCapacityEnvelopeProfile))
            ' Clearing first makes a read replace the list's contents instead of appending to
            ' profiles already there.
            p.Clear()

            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "StrutCapacityEnvelopeProfile"
                        ' A new structure per child gives each list entry its own fields and
                        ' arrays; any element missing from the XML leaves that field at its
                        ' default (Nothing, False).
                        Dim bb As New StrutCapacityEnvelopeProfile
                        ' Only the profile element's children are passed, so its own ID attribute
                        ' is not read back.
                        ReadStrutCapacityEnvelopeProfileXML(w.ChildNodes, bb)
                        p.Add(bb)
                End Select


            Next
        End Sub
        ''' <summary>
        ''' Boolean fields are written as their string form ("True" or "False"), which the reader's
        ''' implicit conversion turns back into Boolean.
        ''' </summary>
        Public Shared Sub WriteStrutCapacityEnvelopeProfileToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef p As StrutCapacityEnvelopeProfile, ByRef ID As String)
            wn.WriteStartElement(GENNAME)

            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Name", p.Name)
            wn.WriteElementString("UseCapProfile", p.UseCapProfile)
            wn.WriteElementString("IsAllowable", p.IsAllowable)
            WriteDoubleArrayToXM(wn, "P", p.P, "array")
            WriteDoubleArrayToXM(wn, "L", p.L, "array")

            wn.WriteEndElement()
        End Sub
        Public Shared Sub ReadStrutCapacityEnvelopeProfileXML(ByRef wn As Xml.XmlNodeList, ByRef p As StrutCapacityEnvelopeProfile)
            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "Name" : p.Name = w.InnerText
                    Case "UseCapProfile" : p.UseCapProfile = w.InnerText
                    Case "IsAllowable" : p.IsAllowable = w.InnerText

                    ' The arrays are read from the element itself rather than from its InnerText,
                    ' matching how WriteDoubleArrayToXM writes them.
                    Case "P" : ReadDoubleArrayFromXML(w, p.P)
                    Case "L" : ReadDoubleArrayFromXML(w, p.L)

                End Select
            Next
        End Sub
        ''' <summary>
        ''' MemberwiseClone makes a shallow copy: value-type fields are duplicated, but
        ''' reference-type fields, including arrays, stay shared between original and clone. Order
        ''' is preserved, and an empty input returns an empty list.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of HydraulicStrut)) As List(Of HydraulicStrut)
            Dim st As New List(Of HydraulicStrut)
            For Each snow In L
                st.Add(snow.MemberwiseClone)
            Next
            Return st
        End Function
    End Class
    Public Structure StrutPlateStiffenerConnection
        ''' <summary>
        ''' Περιγράφει το ειδικό profile 
        ''' Α) που ενώνει ένα στήριγμα με μια πλάκα
        ''' Β) Με στιβαρώσεις
        ''' </summary>

        Public UsePlate As Boolean
        Public ShapeType As Integer
        Public LstBot As Double
        Public LstTop As Double
        Public Dstiff1 As Double
        Public tStiff As Double
        Public Bpl As Double
        Public Dpl As Double
        Public Tplate As Double
        Public Nstiff As Integer
        Public HasStiffeners As Boolean

    End Structure
    ''' <summary>
    ''' Fields are independent values; nothing in this module reads or writes this structure.
    ''' </summary>
    Public Structure StrutConnection
        Public Type As Integer
        Public ID As String
        Public tP As Double 'the thickness of the pl
        Public D As Double   'the diameter of the corresponding node Αν D>0 το άκρο δνει πάνω στο άλλο αντικείμενο (λχ πάνω σε ένα κάθετο κανονικό στήριγμα) , αν D<0 από πάνω!!, 
        Public B As Double
        Public Npl_Start As Integer 'the number of plates atacched (predefined to be always 4 nodes) 
        Public Npl_Strut As Integer 'the number of plates atacched (predefined to be always 4 nodes) 


    End Structure

    ''' <summary>
    ''' Every field here is matched by one Case in ReadStrutTransitionXML; renaming a field or
    ''' element must be done on both sides.
    ''' </summary>
    Public Structure StrutTransition
        Public ID As String
        Public ShapeType As Integer
        Public L As Double
        Public Dstart As Double
        Public Dend As Double
        Public Bstart As Double
        Public Bend As Double


        Public ConnectionFlangeStart As Double
        Public ConnectionFlangeEnd As Double
        Public tFlanges As Double
        Public t As Double


        Public HasStiffenersStart As Boolean
        Public HasStiffenersEnd As Boolean
        Public StiffennersConnect As Boolean
        Public Lstiff1 As Double
        Public Lstiff2 As Double
        Public Dstiff1 As Double
        Public Dstiff2 As Double
        Public Tstiff As Double
        Public Nstiffeners As Integer
        Public Nitems As Integer
        Public Offset As Double
    End Structure


    ''' <summary>
    ''' P and L are arrays, which are reference types, so copying this structure copies only the
    ''' array references and both copies see the same elements.
    ''' </summary>
    Public Structure StrutCapacityEnvelopeProfile
        Public Name As String
        Public UseCapProfile As Boolean
        Public IsAllowable As Boolean
        Public P() As Double
        Public L() As Double
    End Structure

End Module
