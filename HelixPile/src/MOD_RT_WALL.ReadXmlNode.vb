' Restores a wall's saved settings from an XML node by walking its child elements once, in
' document order. Each element's local name picks a member, and its inner text is converted with
' CInt, CDbl or CBool. The nested Coordinates and Rebars groups are rebuilt into arrays or lists
' sized from a leading Points count. User points, piles, infill zones, blocks and galleries go to
' the reading helpers of their own types. Element names not matched are skipped, so members
' without an element keep the values they held before the call.
Imports System.Double
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MODgraphs
Imports HelixPile.SHARED_OPS
Imports MathNet.Numerics.RootFinding
Imports System.Runtime.InteropServices

Partial Module MOD_RT_WALL

#Region "Definition of RT_Wall"
Partial Public Class RT_Wall

    'Riferimenti per le condizioni di carico:

    'Condizioni al contorno (vanno salvate o inserite manualmente)

    'Indici per riferimento dei materiali

    'FLAGS

    Public Sub ReadXML(ByRef wn As Xml.XmlNode)
        ' A repeated element name simply overwrites the earlier value. A text that the conversion
        ' cannot parse throws InvalidCastException, which ends the read with the members handled
        ' so far already changed.
        For Each wnn As Xml.XmlNode In wn.ChildNodes
            Select Case wnn.LocalName
                Case "Name" : Name = wnn.InnerText
                Case "Type" : Type = CInt(wnn.InnerText)
                ' CDbl and CInt parse with the current culture's number format, so the decimal
                ' separator in the file must match that culture.
                Case "B" : B = CDbl(wnn.InnerText)
                Case "H" : H = CDbl(wnn.InnerText)
                Case "IboTR" : IboTR = CInt(wnn.InnerText)
                Case "iKey1" : iKey1 = CInt(wnn.InnerText)
                Case "iKey2" : iKey2 = CInt(wnn.InnerText)
                Case "iTopL" : iTopL = CInt(wnn.InnerText)
                Case "iTopR" : iTopR = CInt(wnn.InnerText)
                Case "Th" : Th = CDbl(wnn.InnerText)
                Case "Tk" : Tk = CDbl(wnn.InnerText)
                Case "Ts" : Ts = CDbl(wnn.InnerText)
                Case "TstemExtend" : TstemExtend = CDbl(wnn.InnerText)
                Case "Tt" : Tt = CDbl(wnn.InnerText)
                Case "UseBackSlope" : UseBackSlope = CBool(wnn.InnerText)
                Case "UseFrontSlope" : UseFrontSlope = CBool(wnn.InnerText)
                Case "UseKey" : UseKey = CBool(wnn.InnerText)
                Case "Xh" : Xh = CDbl(wnn.InnerText)
                Case "Xk" : Xk = CDbl(wnn.InnerText)
                Case "Xs" : Xs = CDbl(wnn.InnerText)
                Case "Xt" : Xt = CDbl(wnn.InnerText)
                Case "Yk" : Yk = CDbl(wnn.InnerText)
                Case "Ys" : Ys = CDbl(wnn.InnerText)
                ' The element named "REB_Shring" is passed, together with REB_Shrink, to
                ' ReadRebarXML, which reads the element's children.
                Case "REB_Shring" : ReadRebarXML(wnn, REB_Shrink)
                Case "REB_ShrinkAS" : REB_ShrinkAS = CDbl(wnn.InnerText)
                Case "GeneralType" : GeneralType = CInt(wnn.InnerText)
                Case "Sact" : Sact = CDbl(wnn.InnerText)
                Case "SpaceH" : SpaceH = CDbl(wnn.InnerText)
                Case "Spass" : Spass = CDbl(wnn.InnerText)
                Case "WidthH" : WidthH = CDbl(wnn.InnerText)
                Case "AbutmentWidth" : AbutmentWidth = CDbl(wnn.InnerText)
                Case "UseCap" : UseCap = CBool(wnn.InnerText)
                Case "h1_cap" : h1_cap = CDbl(wnn.InnerText)
                Case "h2_cap" : h2_cap = CDbl(wnn.InnerText)
                Case "L1_cap" : L1_cap = CDbl(wnn.InnerText)
                Case "L2_cap" : L2_cap = CDbl(wnn.InnerText)
                Case "CopeTop" : CopeTop = CBool(wnn.InnerText)
                Case "Hcope" : Hcope = CDbl(wnn.InnerText)
                Case "AngleCope" : AngleCope = CDbl(wnn.InnerText)

                Case "UserHasKey" : UserHasKey = CBool(wnn.InnerText)
                Case "Coordinates"
                    ' Both arrays are cleared first, so old points never survive. A Coordinates
                    ' element with no Points count leaves them Nothing, and any later Point then
                    ' fails on the empty array.
                    x = Nothing
                    y = Nothing
                    ' Points must come before any Point child. A negative count leaves the arrays
                    ' unallocated.
                    Dim npt As Integer = -1
                    Dim icount As Integer = -1
                    For Each wnnn As Xml.XmlNode In wnn.ChildNodes
                        Select Case wnnn.LocalName
                            Case "Points"
                                npt = CInt(wnnn.InnerText)
                                If npt >= 0 Then
                                    ' ReDim x(npt) makes indices 0 to npt, that is npt+1 slots.
                                    ' For example, Points=3 gives four slots, 0 to 3.
                                    ReDim x(npt)
                                    ReDim y(npt)
                                End If
                            Case "Point"
                                ' icount starts at -1, so the first Point writes index 0. A Point
                                ' missing x or y still uses up an index and leaves 0 there.
                                icount += 1
                                For Each wnnnc As Xml.XmlNode In wnnn.ChildNodes
                                    Select Case wnnnc.LocalName
                                        Case "x"
                                            x(icount) = CDbl(wnnnc.InnerText)
                                        Case "y"
                                            y(icount) = CDbl(wnnnc.InnerText)
                                    End Select
                                Next
                        End Select
                    Next
                Case "Rebars"
                    ' The rebar list is replaced by a new empty one. Its entries come only from
                    ' ResizeReinforcementSet, which runs when a non-negative Points count is read.
                    RebarSets = New List(Of ReinforcementSet) : Dim npt As Integer = -1
                    Dim icount As Integer = -1
                    For Each wnnn As Xml.XmlNode In wnn.ChildNodes
                        Select Case wnnn.LocalName
                            Case "Points" : npt = CInt(wnnn.InnerText)
                                If npt >= 0 Then
                                    ResizeReinforcementSet(npt, True)
                                End If
                            ' Each REB element advances icount by one. Its children then write
                            ' into entry icount of both REB and RebarSets, so REB elements are
                            ' matched to entries by position alone.
                            Case "REB"
                                icount += 1
                                For Each wnnnc As Xml.XmlNode In wnnn.ChildNodes
                                    Select Case wnnnc.LocalName
                                        Case "Rebar_steel"
                                            ' The nested Rebar_steel element is passed to
                                            ' ReadRebarXML together with REB(icount), the same
                                            ' reader used for the shrinkage rebar.
                                            ReadRebarXML(wnnnc, REB(icount))
                                        Case "REB_C"
                                            RebarSets(icount).C = CDbl(wnnnc.InnerText)
                                        Case "REB_N"
                                            RebarSets(icount).N = CDbl(wnnnc.InnerText)
                                        Case "REB_S"
                                            RebarSets(icount).Space = CDbl(wnnnc.InnerText)
                                        Case "REB_Use"
                                            RebarSets(icount).Use = CBool(wnnnc.InnerText)
                                        Case "REB_Ast"
                                            RebarSets(icount).Ast = CDbl(wnnnc.InnerText)
                                    End Select
                                Next
                        End Select
                    Next
                Case "UseStem" : UseStem = CBool(wnn.InnerText)
                Case "UseToe" : UseToe = CBool(wnn.InnerText)
                Case "DrainBackFace" : DrainBackFace = CBool(wnn.InnerText)
                Case "UseHeel" : UseHeel = CBool(wnn.InnerText)
                Case "UseDriveAtBackEdge" : UseDriveAtBackEdge = CBool(wnn.InnerText)
                Case "ConcSteelIndex" : ConcSteelIndex = CInt(wnn.InnerText)
                Case "ConcMatIndex" : ConcMatIndex = CInt(wnn.InnerText)
                Case "useUserPTS" : useUserPTS = CBool(wnn.InnerText)
                Case "UserPT"
                    ' User points are handed to ReadDpointListFromXML together with the whole
                    ' UserPT element.
                    ReadDpointListFromXML(wnn, UserPT)
                Case "PilesAreFixed" : PilesAreFixed = CBool(wnn.InnerText)
                Case "FootingPiles"
                    ' Piles are read by FootingPile.ReadXMLlist from the FootingPiles element.
                    FootingPile.ReadXMLlist(wnn, Piles)
                Case "Quay_Nx" : Quay_Nx = CInt(wnn.InnerText)
                Case "Quay_Ny" : Quay_Ny = CInt(wnn.InnerText)

                Case "Quay_TwallExternal" : Quay_TwallExternal = CDbl(wnn.InnerText)
                Case "Quay_TwallInternal" : Quay_TwallInternal = CDbl(wnn.InnerText)
                Case "Quay_Tceiling" : Quay_Tceiling = CDbl(wnn.InnerText)
                Case "Quay_Tfloor" : Quay_Tfloor = CDbl(wnn.InnerText)
                ' Infill zones use the reader in MOD_QuayWallOptions, named in full there.
                Case "InfillZones" : MOD_QuayWallOptions.InfillZone.ReadXMLlist(wnn, InfillZones)

                Case "Blocks" : SegmentalBlock.ReadXMLlist(wnn, Blocks)

                ' Unlike the other list readers, this one receives the element's ChildNodes rather
                ' than the element itself.
                Case "Galleries" : DrainageGallery.ReadXMLlist(wnn.ChildNodes, Galleries)
            End Select
        Next
    End Sub

End Class
#End Region

End Module
