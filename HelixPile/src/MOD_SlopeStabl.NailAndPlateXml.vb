' Saves and restores soil nails and bearing plates as XML, one child element per field. Option
' Strict Off lets numbers and Booleans become element text on writing, and lets element text
' become typed fields on reading. SoilNail.WriteToXML emits a SoilNail element with its scalar
' fields first, then a StagesNumber value and one StageData element per stage.
' SoilNail.ReadXMLlist rebuilds a list from such elements through ReadFromXML. BearingPlate
' follows the same pattern: WriteXMLlist wraps all plates in one container element, and
' ReadXMLlist rebuilds them in document order.
Option Strict Off
Option Explicit On


Imports HelixPile.EXTR_CompositeMaterial
Imports HelixPile.MODBasicFoundations
Imports HelixPile.MODcptData
Imports HelixPile.MODgeoModel
Imports HelixPile.MODgraphs
Imports HelixPile.MODnActiveSite
Imports HelixPile.MODplaxis
Imports HelixPile.MODsheetpileHorizon
Imports HelixPile.MODslope
Imports HelixPile.MODsoil
Imports HelixPile.MODsoilLayer
Imports VB = Microsoft.VisualBasic
Imports System.Xml
Imports HelixPile.MODextremadura
Partial Module MOD_SlopeStabl

    Partial Public Class SoilNail




        ''' <summary>
        ''' Writes the nail as a SoilNail element with ID as an attribute; before writing the stages
        ''' it may resize some of the nail's own per-stage arrays, so the call changes the object.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("SoilNail")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Me.Name)
            w.WriteElementString("TiebackIndex", Me.TiebackIndex)
            w.WriteElementString("Ltotal", Me.Ltotal)
            w.WriteElementString("Lfree", Me.Lfree)
            w.WriteElementString("Lfix", Me.Lfix)
            w.WriteElementString("Angle", Me.Angle)
            w.WriteElementString("AnglePlate", Me.AnglePlate)
            w.WriteElementString("S", Me.S)
            w.WriteElementString("Emat", Me.Emat)
            w.WriteElementString("IsPermanent", Me.IsPermanent)
            w.WriteElementString("ExamineInternal", Me.ExamineInternal)
            w.WriteElementString("IncludeShear", Me.IncludeShear)
            w.WriteElementString("X", Me.X)
            w.WriteElementString("Z", Me.Z)
            w.WriteElementString("X1", Me.X1)
            w.WriteElementString("Z1", Me.Z1)
            w.WriteElementString("X2", Me.X2)
            w.WriteElementString("Z2", Me.Z2)
            w.WriteElementString("nDIV", Me.nDIV)
            w.WriteElementString("DL", Me.DL)

            w.WriteElementString("ConnectToFacing", Me.ConnectToFacing)
            w.WriteElementString("FacingIndex", Me.FacingIndex)

            w.WriteElementString("UsePlate", Me.UsePlate)
            w.WriteElementString("PlateIndex", Me.PlateIndex)
            w.WriteElementString("PlatePositionOption", Me.PlatePositionOption)
            w.WriteElementString("PlateConnectOffset", Me.PlateConnectOffset)
            w.WriteElementString("PlateConnectPositionX", Me.PlateConnectPosition.X)
            w.WriteElementString("PlateConnectPositionY", Me.PlateConnectPosition.Y)
            w.WriteElementString("PlateUseUserStrength", Me.PlateUseUserStrength)
            w.WriteElementString("PlateUserStrength", Me.PlateUserStrength)

            w.WriteElementString("UsePercentageLoss", Me.UsePercentageLoss)
            ' StagesNumber holds the upper bound of IsActive, not its length: with four stages
            ' (indices 0 to 3) the value written is 3 and the loop below emits four StageData
            ' elements.
            Dim StgCount As Integer = Me.IsActive.GetUpperBound(0)
            w.WriteElementString("StagesNumber", StgCount)

            Dim i As Integer
            ' CapLoss, Tcorroded, CustomCap and UseCustomCap are set to IsActive's upper bound so
            ' the loop can index them for every stage; ReDim Preserve keeps existing entries and
            ' new ones take the default, e.g. CapLoss with upper bound 1 and StgCount 3 gains
            ' entries 2 and 3, written as 0.
            If Me.CapLoss.GetUpperBound(0) <> StgCount Then
                ReDim Preserve Me.CapLoss(StgCount)
            End If

            If Me.Tcorroded.GetUpperBound(0) <> StgCount Then
                ReDim Preserve Me.Tcorroded(StgCount)
            End If

            If Me.CustomCap.GetUpperBound(0) <> StgCount Then
                ReDim Preserve Me.CustomCap(StgCount)
            End If

            If Me.UseCustomCap.GetUpperBound(0) <> StgCount Then
                ReDim Preserve Me.UseCustomCap(StgCount)
            End If

            For i = 0 To StgCount
                w.WriteStartElement("StageData")
                ' The Number attribute is the stage index that ReadFromXML uses to put the values
                ' back into the same array slots.
                w.WriteAttributeString("Number", i)
                w.WriteElementString("IsActive", Me.IsActive(i))
                w.WriteElementString("UseCapacityLoss", Me.UseCapacityLoss(i))
                w.WriteElementString("CapLoss", Me.CapLoss(i))
                w.WriteElementString("Tcorroded", Me.Tcorroded(i))
                w.WriteElementString("UseCustomCap", Me.UseCustomCap(i))
                w.WriteElementString("CustomCap", Me.CustomCap(i))
                w.WriteEndElement()
            Next
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Clears L, then appends one new SoilNail per node named SoilNail, in node order; other
        ''' nodes are skipped, so a list without SoilNail nodes leaves L empty.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of SoilNail))

            L.Clear()

            For Each xn As XmlNode In wn
                Dim s As String = xn.LocalName
                Select Case s
                    Case "SoilNail"
                        Dim t As New SoilNail
                        t.ReadFromXML(xn)
                        L.Add(t)
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Assigns each recognised child element to its field; unknown elements are ignored and
        ''' absent ones leave the field as constructed. Text is converted implicitly, so non-numeric
        ''' text for a numeric field throws an InvalidCastException, except PlateUserStrength, which
        ''' is only taken when IsNumeric accepts it.
        ''' </summary>
        Public Sub ReadFromXML(ByRef w2 As XmlNode)
            For Each xn As XmlNode In w2.ChildNodes
                Dim s As String = xn.LocalName
                Select Case s
                    Case "Name" : Me.Name = xn.InnerText
                    Case "TiebackIndex" : Me.TiebackIndex = xn.InnerText
                    Case "Ltotal" : Me.Ltotal = xn.InnerText
                    Case "Lfree" : Me.Lfree = xn.InnerText
                    Case "Lfix" : Me.Lfix = xn.InnerText
                    Case "Angle" : Me.Angle = xn.InnerText
                    Case "AnglePlate" : Me.AnglePlate = xn.InnerText
                    Case "S" : Me.S = xn.InnerText
                    Case "Emat" : Me.Emat = xn.InnerText
                    Case "IsPermanent" : Me.IsPermanent = xn.InnerText
                    Case "ExamineInternal" : Me.ExamineInternal = xn.InnerText
                    Case "IncludeShear" : Me.IncludeShear = xn.InnerText
                    Case "X" : Me.X = xn.InnerText
                    Case "Z" : Me.Z = xn.InnerText
                    Case "X1" : Me.X1 = xn.InnerText
                    Case "Z1" : Me.Z1 = xn.InnerText
                    Case "X2" : Me.X2 = xn.InnerText
                    Case "Z2" : Me.Z2 = xn.InnerText
                    Case "nDIV" : Me.nDIV = xn.InnerText
                    Case "DL" : Me.DL = xn.InnerText

                    Case "ConnectToFacing" : Me.ConnectToFacing = xn.InnerText
                    Case "FacingIndex" : Me.FacingIndex = xn.InnerText

                    Case "UsePlate" : Me.UsePlate = xn.InnerText
                    Case "PlateIndex" : Me.PlateIndex = xn.InnerText
                    Case "PlatePositionOption" : Me.PlatePositionOption = xn.InnerText
                    Case "PlateConnectOffset" : Me.PlateConnectOffset = xn.InnerText
                    Case "PlateConnectPositionX" : Me.PlateConnectPosition.X = xn.InnerText
                    Case "PlateConnectPositionY" : Me.PlateConnectPosition.Y = xn.InnerText
                    Case "PlateUseUserStrength" : Me.PlateUseUserStrength = xn.InnerText
                    Case "PlateUserStrength"
                        If IsNumeric(xn.InnerText) Then Me.PlateUserStrength = xn.InnerText

                    Case "UsePercentageLoss" : Me.UsePercentageLoss = xn.InnerText
                    ' StagesNumber must be read before any StageData, since StageData writes into
                    ' the per-stage arrays by index; WriteToXML emits it first, and
                    ' RedimInputParameters gets the same upper bound the writer stored.
                    Case "StagesNumber"
                        Dim StgCount As Integer = xn.InnerText
                        Me.RedimInputParameters(StgCount)
                    Case "StageData"
                        ' The Number attribute must be present, and its value picks the array
                        ' slot, so it has to lie within the StagesNumber read earlier.
                        Dim StgIndex As Integer = xn.Attributes("Number").Value
                        For Each xx As XmlNode In xn.ChildNodes
                            Dim ss As String = xx.LocalName
                            Select Case ss
                                Case "IsActive" : Me.IsActive(StgIndex) = xx.InnerText
                                Case "UseCapacityLoss" : Me.UseCapacityLoss(StgIndex) = xx.InnerText
                                Case "CapLoss" : Me.CapLoss(StgIndex) = xx.InnerText
                                Case "Tcorroded" : Me.Tcorroded(StgIndex) = xx.InnerText
                                Case "UseCustomCap" : Me.UseCustomCap(StgIndex) = xx.InnerText
                                Case "CustomCap" : Me.CustomCap(StgIndex) = xx.InnerText
                            End Select
                        Next
                End Select
            Next
        End Sub
    End Class

    Partial Public Class BearingPlate

        ''' <summary>
        ''' With True the plate takes a tag from the helper, based on the project's next free
        ''' bearing plate index; ReadXMLlist passes False so that building a plate for loading does
        ''' not call that helper.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean)
            If (OptionSetTag) Then TAG = cl_HololensExporterDeep.DeepExLinkUtils.GetBearingPlateTag(MOD_3D_Project.Project3D.GetNextAvailableBearingPlateIndex())
        End Sub
        Public Name As String = "New bearing plate"
        Public IsConcrete As Boolean
        Public t1 As Double         'spessore piastra
        Public B As Double          'larghezza piastra
        Public Const SHAPE_SQUARE As Integer = 0
        Public Const SHAPE_RECT As Integer = 1

        Public Btop As Double       'larghezza parte superiore (only for holes opening, ie anchor plate)
        Public HasOpening As Boolean        'indica se la piastra ha o meno uno scasso
        Public Dopen As Double      'diametro scasso
        Public SteelMatIndex As Integer
        Public ConcMatIndex As Integer
        Public Sxx As Double  'coefficiente sicurezza trazione barra
        Public TAG As String = " "  'tag of the instrument (codice che identifica lo strumento)

        Public ShapeType As Integer 'indica se - nel caso di opening - occorre disegnare una piastra quadrata oppure rettangolare

        ''' <summary>
        ''' Wraps the plates in one element named GENNAME with ID "list", and writes each plate as a
        ''' BearingPlate element whose ID is its zero-based position: index starts at -1 and is
        ''' raised before each write, giving IDs 0, 1, 2 for three plates. An empty list still
        ''' writes the empty container.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef v As List(Of BearingPlate))

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            Dim index As Integer = -1
            For Each p As BearingPlate In v
                index += 1
                p.WriteToXML(wn, "BearingPlate", index)
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the container's child nodes. Clears v and rebuilds it in document order from
        ''' nodes named BearingPlate; only their child nodes are passed on, so the ID attributes are
        ''' not read.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef v As List(Of BearingPlate))

            v.Clear()

            For Each xn As XmlNode In wn
                Dim s As String = xn.LocalName
                Select Case s
                    Case "BearingPlate"
                        Dim t As New BearingPlate(False)
                        t.ReadXML(xn.ChildNodes)
                        v.Add(t)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The element name comes from GENNAME; WriteXMLlist passes BearingPlate, the only name
        ''' ReadXMLlist accepts. Boolean and numeric fields become text by implicit conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Me.Name)
            wn.WriteElementString("IsConcrete", Me.IsConcrete)
            wn.WriteElementString("t1", Me.t1)
            wn.WriteElementString("B", Me.B)
            wn.WriteElementString("Btop", Me.Btop)
            wn.WriteElementString("HasOpening", Me.HasOpening)
            wn.WriteElementString("Dopen", Me.Dopen)
            wn.WriteElementString("SteelMatIndex", Me.SteelMatIndex)
            wn.WriteElementString("ConcMatIndex", Me.ConcMatIndex)
            wn.WriteElementString("Sxx", Me.Sxx)
            wn.WriteElementString("TAG", Me.TAG)
            wn.WriteElementString("ShapeType", Me.ShapeType)
            wn.WriteEndElement()
        End Sub


    End Class

End Module
