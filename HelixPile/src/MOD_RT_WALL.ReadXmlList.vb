' Loads a wall definition from XML into the public fields of RT_Wall and writes the wall's pile
' list back out as an XML string. ReadXML walks a flat list of element nodes and dispatches on
' each element's local name: simple values are converted in place, while the Coordinates and
' Rebars sections are nested loops that size their storage from a "Points" child before filling
' entries in document order. Lists such as piles, infill zones, blocks, galleries and user points
' are handed to their own list readers. writePilesXMLString emits a FootingPiles element with the
' same name that ReadXML dispatches on, so its output can feed the pile branch of the reader.
Imports HelixPile.MOD_QuayWallOptions

Imports HelixPile.MOD_Ground
Imports HelixPile.MOD_Soil
Imports HelixPile.MOD_UI
Imports HelixPile.MOD_XML
Imports System.Text

Partial Module MOD_RT_WALL

    Partial Public Class RT_Wall


        ''' <summary>
        ''' Each field is set by ReadXML from the child element of the same name, except
        ''' REB_ShrinkAS and x and y, whose element names differ or are nested; a field with no
        ''' matching element keeps whatever value it already had.
        ''' </summary>
        Public Name As String

        Public H As Double
        Public B As Double
        Public UseBackSlope, UseFrontSlope As Boolean
        Public Xs, Ys, Ts As Double
        Public TstemExtend As Double

        Public UseKey As Boolean
        Public Xk, Yk, Tk As Double

        Public Xh, Th As Double
        Public Xt, Tt As Double

        ''' <summary>
        ''' x and y are parallel arrays filled together from the Coordinates section, so entry i of
        ''' each belongs to the same point.
        ''' </summary>
        Public x() As Double
        Public y() As Double

        Public REB_ShrinkAS As Double


        Public iTopL, iTopR As Integer
        Public IboTR As Integer

        Public iKey1, iKey2 As Integer

        Public UseStem, UseToe As Boolean
        Public UseHeel As Boolean
        Public DrainBackFace As Boolean
        Public UseDriveAtBackEdge As Boolean
        Public ConcMatIndex As Integer
        Public ConcSteelIndex As Integer

        ' Definition of Wall  
        Public Type As Integer

        Public SpaceH As Double

        Public WidthH As Double
        Public Spass As Double
        Public Sact As Double


        Public useUserPTS As Boolean

        Public GeneralType As Integer

        Public PilesAreFixed As Boolean


        Public AbutmentWidth As Double

       ' Caps
        Public UseCap As Boolean

        Public CopeTop As Boolean
        Public Hcope As Double

        ''' <summary>
        ''' Elements are handled in document order and names with no Case are ignored, so a repeated
        ''' element overwrites the earlier value. CInt, CDbl and CBool throw on text they cannot
        ''' convert; CInt rounds half to even, so "2.5" gives 2.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each nn As System.Xml.XmlNode In wn
                Select Case nn.LocalName

                    Case "Name" : Name = nn.InnerText
                    Case "Type" : Type = CInt(nn.InnerText)

                    Case "B" : B = CDbl(nn.InnerText)
                    Case "H" : H = CDbl(nn.InnerText)

                    Case "IboTR" : IboTR = CInt(nn.InnerText)
                    Case "iKey1" : iKey1 = CInt(nn.InnerText)
                    Case "iKey2" : iKey2 = CInt(nn.InnerText)
                    Case "iTopL" : iTopL = CInt(nn.InnerText)
                    Case "iTopR" : iTopR = CInt(nn.InnerText)

                    Case "Th" : Th = CDbl(nn.InnerText)
                    Case "Tk" : Tk = CDbl(nn.InnerText)
                    Case "Ts" : Ts = CDbl(nn.InnerText)
                    Case "Tt" : Tt = CDbl(nn.InnerText)
                    Case "TstemExtend" : TstemExtend = CDbl(nn.InnerText) 'Thickness_Extension_Stem

                    Case "UseBackSlope" : UseBackSlope = CBool(nn.InnerText)
                    Case "UseFrontSlope" : UseFrontSlope = CBool(nn.InnerText)

                    Case "UseKey" : UseKey = CBool(nn.InnerText)

                    Case "Xh" : Xh = CDbl(nn.InnerText)
                    Case "Xk" : Xk = CDbl(nn.InnerText)
                    Case "Xs" : Xs = CDbl(nn.InnerText)
                    Case "Xt" : Xt = CDbl(nn.InnerText)
                    Case "Yk" : Yk = CDbl(nn.InnerText)
                    Case "Ys" : Ys = CDbl(nn.InnerText)


                    Case "REB_Shrink" : ReadRebarXML(nn, REB_Shrink)
                    Case "REB_ShrinkAS" : REB_ShrinkAS = CDbl(nn.InnerText)


                    Case "GeneralType" : GeneralType = CInt(nn.InnerText)


                    Case "Sact" : Sact = CDbl(nn.InnerText)
                    Case "SpaceH" : SpaceH = CDbl(nn.InnerText)
                    Case "Spass" : Spass = CDbl(nn.InnerText)
                    Case "WidthH" : WidthH = CDbl(nn.InnerText)

                    Case "AbutmentWidth" : AbutmentWidth = CDbl(nn.InnerText)

                    Case "UseCap" : UseCap = CBool(nn.InnerText)
                    Case "h1_cap" : h1_cap = CDbl(nn.InnerText)
                    Case "h2_cap" : h2_cap = CDbl(nn.InnerText)
                    Case "L1_cap" : L1_cap = CDbl(nn.InnerText)
                    Case "L2_cap" : L2_cap = CDbl(nn.InnerText)

                    Case "CopeTop" : CopeTop = CBool(nn.InnerText)
                    Case "Hcope" : Hcope = CDbl(nn.InnerText)
                    Case "AngleCope" : AngleCope = CDbl(nn.InnerText)

                    Case "Coordinates"

                        ' np starts at -1 so the first Point is stored at index 0.
                        Dim np As Integer = -1
                        Dim n As Integer
                        For Each nnn As Xml.XmlNode In nn.ChildNodes
                            Select Case nnn.LocalName
                                Case "Points"
                                    n = CInt(nnn.InnerText)
                                    ' ReDim x(n) gives n+1 slots, so Points=3 allows four Point
                                    ' entries at indices 0 to 3; a fifth would index 4 and throw.
                                    ' Points must precede every Point, otherwise the arrays keep
                                    ' their earlier size or are unset. A negative count leaves the
                                    ' arrays untouched.
                                    If n >= 0 Then ReDim x(n), y(n)
                                Case "Point"
                                    ' The index advances once per Point even if that point lacks
                                    ' an x or y child, so the slots stay aligned with the order of
                                    ' Point elements.
                                    np += 1
                                    For Each nnnn As Xml.XmlNode In nnn.ChildNodes
                                        Select Case nnnn.LocalName
                                            Case "x" : x(np) = CDbl(nnnn.InnerText)
                                            Case "y" : y(np) = CDbl(nnnn.InnerText)
                                        End Select
                                    Next

                            End Select
                        Next

                    Case "Rebars"

                        ' Same counting scheme as Coordinates: np indexes the REB entries in order
                        ' from 0.
                        Dim np As Integer = -1
                        Dim n As Integer
                        For Each nnn As Xml.XmlNode In nn.ChildNodes
                            Select Case nnn.LocalName
                                Case "Points"
                                    n = CInt(nnn.InnerText)
                                    ' RebarSets is replaced with an empty list before resizing, so
                                    ' rebar sets from an earlier read do not carry over into this
                                    ' one.
                                    RebarSets = New List(Of ReinforcementSet)
                                    If n >= 0 Then Me.ResizeReinforcementSet(n, True)

                                ' Each REB entry writes into RebarSets(np) and REB(np), so it
                                ' relies on the Points element having appeared earlier in the same
                                ' Rebars section and on ResizeReinforcementSet having made room
                                ' for index np.
                                Case "REB"
                                    np += 1
                                    For Each nnnn As Xml.XmlNode In nnn.ChildNodes
                                        Select Case nnnn.LocalName
                                            Case "Rebar_Steel" : ReadRebarXML(nnnn, Me.REB(np))
                                            Case "REB_C" : Me.RebarSets(np).C = CDbl(nnnn.InnerText)
                                            Case "REB_N" : Me.RebarSets(np).N = CDbl(nnnn.InnerText)
                                            Case "REB_S" : Me.RebarSets(np).Space = CDbl(nnnn.InnerText)
                                            Case "REB_Use" : Me.RebarSets(np).Use = CBool(nnnn.InnerText)
                                            Case "REB_Ast" : Me.RebarSets(np).Ast = CDbl(nnnn.InnerText)
                                        End Select
                                    Next

                            End Select
                        Next

                    Case "UseStem" : UseStem = CBool(nn.InnerText)
                    Case "UseToe" : UseToe = CBool(nn.InnerText)
                    Case "DrainBackFace" : DrainBackFace = CBool(nn.InnerText)
                    Case "UseHeel" : UseHeel = CBool(nn.InnerText)
                    Case "UseDriveAtBackEdge" : UseDriveAtBackEdge = CBool(nn.InnerText)
                    Case "ConcSteelIndex" : ConcSteelIndex = CInt(nn.InnerText)
                    Case "ConcMatIndex" : ConcMatIndex = CInt(nn.InnerText)


                    Case "useUserPTS" : useUserPTS = CBool(nn.InnerText)
                    ' UserPT is filled regardless of useUserPTS; the flag is stored separately and
                    ' this reader does not consult it.
                    Case "UserPT" :   ReadDpointListFromXML(nn, UserPT)

                    Case "PilesAreFixed" : PilesAreFixed = CBool(nn.InnerText)
                    Case "FootingPiles" : MOD_Footings.FootingPile.ReadXMLlist(nn, Piles)

                    Case "Quay_Nx" : Quay_Nx = CInt(nn.InnerText)
                    Case "Quay_Ny" : Quay_Ny = CInt(nn.InnerText)
                    Case "Quay_TwallExternal" : Quay_TwallExternal = CDbl(nn.InnerText)
                    Case "Quay_TwallInternal" : Quay_TwallInternal = CDbl(nn.InnerText)
                    Case "Quay_Tceiling" : Quay_Tceiling = CDbl(nn.InnerText)
                    Case "Quay_Tfloor" : Quay_Tfloor = CDbl(nn.InnerText)
                    Case "InfillZones" : MOD_QuayWallOptions.InfillZone.ReadXMLlist(nn, InfillZones)

                    Case "Blocks" : MOD_SegmentalBlock.SegmentalBlock.ReadXMLlist(nn, Blocks)
                    ' Galleries receives the child node list, whereas the other list readers here
                    ' receive the container node itself.
                    Case "Galleries" : MOD_RT_WALL.DrainageGallery.ReadXMLlist(nn.ChildNodes, Galleries)

                End Select
            Next

        End Sub
        ''' <summary>
        ''' Returns the pile list as indented XML text, or an empty string if anything in the write
        ''' fails, so callers cannot tell a failure from the result apart by content alone.
        ''' </summary>
        Function writePilesXMLString() As String

            Dim sb As New StringBuilder

            Try
                Dim settings As Xml.XmlWriterSettings = New Xml.XmlWriterSettings()
                settings.Indent = True
                settings.IndentChars = ControlChars.Tab
                settings.Encoding = New UTF8Encoding
                ' The writer targets the StringBuilder directly, so the text only becomes complete
                ' in sb once the writer is flushed and closed below.
                Dim writer As Xml.XmlWriter = Xml.XmlWriter.Create(sb, settings)
                writer.WriteStartElement("FootingPiles")
                ' The Version attribute records MyVersion alongside the piles, giving a reader of
                ' this text the value that was current when it was written.
                writer.WriteAttributeString("Version", MyVersion)
                ' Each pile writes its own element into the shared writer, in list order; an empty
                ' Piles list still yields an empty FootingPiles element.
                For i As Integer = 0 To Me.Piles.Count - 1
                    Me.Piles(i).WriteToXML(writer)
                Next i
                writer.WriteEndElement()
                ' Flush and Close must run before sb is read, otherwise buffered output would be
                ' missing from the returned string.
                writer.Flush()
                writer.Close()
            Catch e As Exception
                Return ""
            End Try

            Return sb.ToString


        End Function


    End Class









End Module
