' Holds the data for reinforcement layers, bar sets and prestressing settings of concrete
' sections, and moves it to and from delimited text, XML and other length units.
' ReinforcementLayer.FromString fills one layer from a delimited text record. ReinforcementSet
' keeps the cover to the bar centre (C) and the clear cover (Cclear) consistent through paired
' conversion methods. PrestressParameters collects the prestress settings and a list of strand
' layers. It writes them as one XML element with the layers nested inside, reads them back by
' element name, copies them into another instance, rescales lengths and builds short labels.
Imports System.Math
Imports HelixPile.MOD_PrestressedReinforcement

Partial Module MOD_ConcreteSections

    ''' <summary>
    ''' Reinforcement layer description for non-rectangular beams
    ''' </summary>
    Partial Public Class ReinforcementLayer

        'Provided for generator function


        Sub FromString(ByRef s As String, ByRef n As Integer, ByRef MyVER As Double, ByRef DIVS As String)
            ' Fields are read in a fixed order, and n is passed by reference on every call, so the
            ' position carried between reads decides which token each field receives; reordering
            ' these lines changes the record layout the reader expects.
            IsCircular = GetTextToCharNew(s, n, DIVS)
            R.Name = GetTextToCharNew(s, n, DIVS)
            R.Ast = GetTextToCharNew(s, n, DIVS)
            R.D = GetTextToCharNew(s, n, DIVS)
            R.Standard = GetTextToCharNew(s, n, DIVS)
            c = GetTextToCharNew(s, n, DIVS)
            nBars = GetTextToCharNew(s, n, DIVS)
            cIsToOuter = GetTextToCharNew(s, n, DIVS)

            X1 = GetTextToCharNew(s, n, DIVS)
            Y1 = GetTextToCharNew(s, n, DIVS)
            X2 = GetTextToCharNew(s, n, DIVS)
            Y2 = GetTextToCharNew(s, n, DIVS)
            RA = GetTextToCharNew(s, n, DIVS)
            ang1 = GetTextToCharNew(s, n, DIVS)
            ang2 = GetTextToCharNew(s, n, DIVS)

            ' The last field is read up to the line break instead of DIVS, so a record ends at the
            ' end of its line.
            Placement = GetTextToCharNew(s, n, vbCrLf)

            ' The clear cover starts equal to c, with no bar diameters subtracted.
            cCLEAR = c
        End Sub

    End Class


    ''' <summary>
    ''' A group of bars of one rebar type, whose cover is held both to the bar centre (C) and as
    ''' clear cover (Cclear), linked through the SetCvalueFromCclear and SetCclearvalueFromC
    ''' methods.
    ''' </summary>
    Public Class ReinforcementSet

        Public R As MOD_Concrete.Rebar
        Public N As Double
        ''' <summary>
        ''' Distance from the concrete outer limit to the centre of these bars, kept in step with
        ''' Cclear by the conversion methods below.
        ''' </summary>
        Public C As Double
        Public Cclear As Double
        Public Ast As Double

        Public UseSpacing As Boolean
        Public Space As Double

        Public Placement As Integer

        Public L1 As Double
        Public L2 As Double

        Public OffsetX As Double

        ''' <summary>
        ''' Toggle for use of this reinforcement set in prestress array definition
        ''' </summary>
        Public Use As Boolean = True
        ''' <summary>
        ''' Builds a new set and assigns every field one by one; R is assigned rather than cloned,
        ''' so whether the copy shares it depends on how Rebar is declared.
        ''' </summary>
        Public Function clone() As ReinforcementSet
            Dim RR As New ReinforcementSet
            RR.R = Me.R
            RR.N = Me.N
            RR.C = Me.C
            RR.Cclear = Me.Cclear
            RR.Ast = Me.Ast
            RR.UseSpacing = Me.UseSpacing
            RR.Space = Me.Space
            RR.Placement = Me.Placement

            RR.L1 = Me.L1
            RR.L2 = Me.L2
            RR.OffsetX = Me.OffsetX

            RR.Use = Me.Use

            clone = RR
        End Function

        ''' <summary>
        ''' Adds the outer bar diameter Rv.D, the clear cover and half of this set's own bar
        ''' diameter; for example Rv.D = 10, Cclear = 30 and R.D = 16 give C = 10 + 30 + 8 = 48.
        ''' Me.Cclear is not updated here.
        ''' </summary>
        Public Sub SetCvalueFromCclear(ByRef Cclear As Double, ByRef Rv As MOD_Concrete.Rebar)
            'Position from concrete outer limit
            Me.C = Rv.D + Cclear + R.D / 2.0
            'me.c -> set C
        End Sub

        ''' <summary>
        ''' Applies one clear cover to every set, storing it in each item's Cclear before
        ''' recomputing C. A Nothing array or Nothing entries are skipped.
        ''' </summary>
        Public Shared Sub SetCvalueFromCclear(ByRef L() As ReinforcementSet, ByRef Rv As MOD_Concrete.Rebar, ByRef Cclear As Double)
            If L Is Nothing = False Then

                For Each Item In L
                    If Item Is Nothing = False Then

                        Item.Cclear = Cclear
                        Item.SetCvalueFromCclear(Cclear, Rv)
                        'Item.c -> set C

                    End If
                Next

            End If
        End Sub

        ''' <summary>
        ''' Recomputes each item's C from its own stored Cclear, for example after Rv or the bar
        ''' diameters change.
        ''' </summary>
        Public Shared Sub SetCvalueFromCclear(ByRef L() As ReinforcementSet, ByRef Rv As MOD_Concrete.Rebar)
            If L Is Nothing = False Then

                For Each Item In L
                    If Item Is Nothing = False Then

                        Item.SetCvalueFromCclear(Item.Cclear, Rv)
                        'Item.c -> set C

                    End If
                Next

            End If
        End Sub

        ''' <summary>
        ''' Inverse of SetCvalueFromCclear: 48 - (10 + 16 / 2) = 30, so converting back and forth
        ''' with the same Rv and R returns the starting value.
        ''' </summary>
        Public Sub SetCclearvalueFromC(ByRef Cval As Double, ByRef Rv As MOD_Concrete.Rebar)
            'Position from concrete outer limit
            Me.Cclear = Cval - (Rv.D + R.D / 2.0)
            'me.cCLEAR -> set cClear
        End Sub

        ''' <summary>
        ''' Stores one centre cover Cval in every set and derives each item's Cclear from it;
        ''' Nothing entries are skipped.
        ''' </summary>
        Public Shared Sub SetCclearvalueFromC(ByRef L() As ReinforcementSet, ByRef Rv As MOD_Concrete.Rebar, ByRef Cval As Double)
            If L Is Nothing = False Then

                For Each Item In L
                    If Item Is Nothing = False Then

                        Item.C = Cval
                        Item.SetCclearvalueFromC(Cval, Rv)
                        'Item.cCLEAR -> set cCLEAR

                    End If
                Next

            End If
        End Sub

        ''' <summary>
        ''' Recomputes each item's Cclear from its own stored C.
        ''' </summary>
        Public Shared Sub SetCclearvalueFromC(ByRef L() As ReinforcementSet, ByRef Rv As MOD_Concrete.Rebar)
            If L Is Nothing = False Then

                For Each Item In L
                    If Item Is Nothing = False Then

                        Item.SetCclearvalueFromC(Item.C, Rv)
                        'Item.cCLEAR -> set cCLEAR

                    End If
                Next

            End If
        End Sub

    End Class

    Partial Public Class PrestressParameters
        Public PrestressType As Integer 'in sezione: 0=iniziale, 1=normale
        Public PrestressMatType As Integer
        Public PrestressMatIndex As Integer 'nel caso in cui l'utente scelga un'armatura inclusa nella table
        ''' <summary>
        ''' Material codes held in PrestressMatType and mapped by ReturnMatDescribe and
        ''' ReturnPrestressMatOnBarIndex.
        ''' </summary>
        Public Const MatTypeSteel As Integer = 0
        Public Const MatStainlessSteel As Integer = 1
        Public Const MatTypeCFRP As Integer = 2
        Public PrestressBarIndex As Integer
        Public PrestressBarLayout As Integer '0=set di barre rotonde, 1=RE Square, 2=RE Rectangular
        Public PrestressBar_D As Double
        Public PrestressBar_B As Double
        Public PrestressBar_cToOuter As Double
        Public PrestressSet_NbarsX As Integer = 4
        Public PrestressSet_NbarsY As Integer = 2
        Public PrestressStrands As New List(Of ReinforcementLayer)
        ''' <summary>
        ''' The default is two thirds of 100, about 66.67.
        ''' </summary>
        Public StrengthPercentAtJacking As Double = 100 * 2.0 / 3.0
        Public jackAtStressLimit As Boolean
        Public jackPercentage As Double
        Public ti As Double = 1.0
        Public td As Double = 120.0
        Public tf As Double = 10000.0
        Public CE As Double = 1
        Public H As Double = 75.0
        ''' <summary>
        ''' Gives a readable label for PrestressMatType; any code other than the three constants
        ''' yields an empty string.
        ''' </summary>
        Public Function ReturnMatDescribe() As String
            Select Case PrestressMatType
                Case PrestressParameters.MatStainlessSteel
                    Return "Stainless steel"
                Case PrestressParameters.MatTypeSteel
                    Return "Steel"
                Case PrestressParameters.MatTypeCFRP
                    Return "CFRP"
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Maps a bar table index to a material by range: 2 or lower (negatives included) gives
        ''' CFRP, 3 and 4 give stainless steel, 5 and above give steel.
        ''' </summary>
        Public Shared Function ReturnPrestressMatOnBarIndex(ByRef MAT_TYPE_PRESTRESS_INDEX As Integer) As Integer
            If MAT_TYPE_PRESTRESS_INDEX <= 2 Then
                Return PrestressParameters.MatTypeCFRP

            ElseIf MAT_TYPE_PRESTRESS_INDEX <= 4 Then
                Return PrestressParameters.MatStainlessSteel

            Else
                Return PrestressParameters.MatTypeSteel
            End If
        End Function
        ''' <summary>
        ''' Builds a short label of the bar layout, with dimensions rounded to MyI.RoundDX digits
        ''' and followed by MyI.UnitD.
        ''' </summary>
        Public Function ReturnReinfDescribe(ByRef MyI As MODprojectInfo.ProjectInformation) As String
            ' The name lookup runs before the layout is tested, so it happens for every layout; a
            ' negative PrestressBarIndex is clamped to 0.
            Dim nm As String = Project3D.PrestressedReinforcements(Max(PrestressBarIndex, 0)).R.Name
            Select Case PrestressBarLayout
                Case 0
                    Return "Circular: " & Round(PrestressBar_D, MyI.RoundDX) & MyI.UnitD & ", " & PrestressSet_NbarsX & "/" & nm
                Case 2
                    ' Rectangular layout shows D x B, and the count is NbarsX by NbarsY + 2, so
                    ' the defaults 4 and 2 print "4x4".
                    Return "RE: " & Round(PrestressBar_D, MyI.RoundDX) & MyI.UnitD & "x" & Round(PrestressBar_B, MyI.RoundDX) & MyI.UnitD & ", " & PrestressSet_NbarsX & "x" & (PrestressSet_NbarsY + 2) & "/" & nm
                Case 1
                    ' Square layout repeats D for both sides and shows only NbarsX.
                    Return "RE: " & Round(PrestressBar_D, MyI.RoundDX) & MyI.UnitD & "x" & Round(PrestressBar_D, MyI.RoundDX) & MyI.UnitD & ", " & PrestressSet_NbarsX & "/" & nm
                Case 3
                    Return "User strand layout"
                Case Else
                    Return ""
            End Select
        End Function


        ''' <summary>
        ''' Writes one PrestressParameters element tagged with ID; ReadXML expects the same element
        ''' names, so renaming one here needs the matching change there.
        ''' </summary>
        Public Sub WriteXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("PrestressParameters")
            x.WriteAttributeString("ID", ID)

            x.WriteElementString("PrestressType", PrestressType)
            x.WriteElementString("PrestressMatType", PrestressMatType)
            x.WriteElementString("PrestressBarIndex", PrestressBarIndex)
            x.WriteElementString("PrestressBarLayout", PrestressBarLayout)
            x.WriteElementString("PrestressBar_cToOuter", PrestressBar_cToOuter)
            ' PrestressBar_D and PrestressBar_B are stored under the names Xdim and Ydim, and
            ' ReadXML maps them back.
            x.WriteElementString("PrestressBar_Xdim", PrestressBar_D)
            x.WriteElementString("PrestressBar_Ydim", PrestressBar_B)
            x.WriteElementString("PrestressSet_NbarsX", PrestressSet_NbarsX)
            x.WriteElementString("PrestressSet_NbarsY", PrestressSet_NbarsY)
            x.WriteElementString("StrengthPercentAtJacking", StrengthPercentAtJacking)
            x.WriteElementString("jackAtStressLimit", jackAtStressLimit)
            x.WriteElementString("jackPercentage", jackPercentage)

            x.WriteElementString("ti", ti)
            x.WriteElementString("td", td)
            x.WriteElementString("tf", tf)
            x.WriteElementString("CE", CE)
            x.WriteElementString("H", H)

            ' Each strand layer is written as a child inside this element, using the same ID.
            For i = 0 To Me.PrestressStrands.Count - 1
                InterfaceAdditionalFunctions.WriteReinforcementLayerXML(x, ID, Me.PrestressStrands(i))
            Next

            x.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Takes the child nodes of a PrestressParameters element and sets fields by element name;
        ''' names that match no case are ignored, so elements may come in any order.
        ''' </summary>
        Public Sub ReadXML(ByRef w As Xml.XmlNodeList)
            For Each nn As Xml.XmlNode In w

                Select Case nn.LocalName
                    Case "PrestressType"
                        PrestressType = nn.InnerText
                    Case "PrestressMatType"
                        PrestressMatType = nn.InnerText
                    Case "PrestressBarIndex"
                        PrestressBarIndex = nn.InnerText
                    Case "PrestressBarLayout"
                        PrestressBarLayout = nn.InnerText
                    Case "PrestressBar_cToOuter"
                        PrestressBar_cToOuter = nn.InnerText
                    Case "PrestressBar_Xdim"
                        PrestressBar_D = nn.InnerText
                    Case "PrestressBar_Ydim"
                        PrestressBar_B = nn.InnerText
                    Case "PrestressSet_NbarsX"
                        PrestressSet_NbarsX = nn.InnerText
                    Case "PrestressSet_NbarsY"
                        PrestressSet_NbarsY = nn.InnerText
                    Case "StrengthPercentAtJacking"
                        StrengthPercentAtJacking = nn.InnerText
                    Case "jackAtStressLimit"
                        jackAtStressLimit = nn.InnerText
                    Case "jackPercentage"
                        jackPercentage = nn.InnerText

                    Case "ti"
                        ti = nn.InnerText
                    Case "td"
                        td = nn.InnerText
                    Case "tf"
                        tf = nn.InnerText
                    Case "CE"
                        CE = nn.InnerText
                    Case "H"
                        H = nn.InnerText

                    ' Each ReinforcementLayer node appends a new layer and fills the last entry;
                    ' layers already in the list are kept, so reading twice into one instance
                    ' duplicates strands.
                    Case "ReinforcementLayer"
                        PrestressStrands.Add(New MOD_ConcreteSections.ReinforcementLayer)
                        InterfaceAdditionalFunctions.ReadReinforcementLayerXML(nn, PrestressStrands(PrestressStrands.Count - 1))

                End Select

            Next
        End Sub


        ''' <summary>
        ''' Copies into S2, not from it; S2 is the destination.
        ''' </summary>
        Public Sub Copy(ByRef S2 As PrestressParameters)
            S2.PrestressType = PrestressType
            S2.PrestressMatType = PrestressMatType
            S2.PrestressBarIndex = PrestressBarIndex
            S2.PrestressBarLayout = PrestressBarLayout
            S2.PrestressBar_cToOuter = PrestressBar_cToOuter
            S2.PrestressBar_D = PrestressBar_D
            S2.PrestressBar_B = PrestressBar_B
            S2.PrestressSet_NbarsX = PrestressSet_NbarsX
            S2.PrestressSet_NbarsY = PrestressSet_NbarsY
            S2.StrengthPercentAtJacking = StrengthPercentAtJacking
            S2.jackAtStressLimit = jackAtStressLimit
            S2.jackPercentage = jackPercentage

            S2.ti = ti
            S2.tf = tf
            S2.td = td
            S2.CE = CE
            S2.H = H

            ' Each strand layer is copied through copyReinforcmentLayer and appended to S2's
            ' existing list, which is not cleared first.
            If Not PrestressStrands Is Nothing Then
                For sIdx = 0 To PrestressStrands.Count - 1
                    Dim zz As New ReinforcementLayer
                    zz = copyReinforcmentLayer(PrestressStrands(sIdx))
                    S2.PrestressStrands.Add(zz)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Multiplies every length by U.D, so with U.D = 25.4 a value of 2 becomes 50.8;
        ''' percentages, ti, td, tf, CE and H are left unchanged.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            PrestressBar_cToOuter *= U.D
            PrestressBar_D *= U.D
            PrestressBar_B *= U.D
            ' Rounding to U.rD digits applies only to these three bar dimensions; strand positions
            ' below are scaled but not rounded here.
            If DoRound Then
                PrestressBar_cToOuter = Round(PrestressBar_cToOuter, U.rD)
                PrestressBar_D = Round(PrestressBar_D, U.rD)
                PrestressBar_B = Round(PrestressBar_B, U.rD)
            End If
            ' Each strand's rebar is converted by ModifyUnits_Rebar with the same rounding flag,
            ' then its geometry and covers are scaled.
            For Each SS In PrestressStrands
                MOD_Concrete.ModifyUnits_Rebar(SS.R, U, DoRound)
                SS.RA *= U.D
                SS.c *= U.D
                SS.cCLEAR *= U.D
                SS.cIsToOuter *= U.D
                SS.X1 *= U.D
                SS.X2 *= U.D
                SS.Y1 *= U.D
                SS.Y2 *= U.D
            Next

        End Sub
        ''' <summary>
        ''' Assigns the rebar of rb to every strand layer, replacing whatever bar each layer held.
        ''' </summary>
        Public Sub ResetUserBars(ByRef rb As PrestressedReinforcement)
            For Each SS In PrestressStrands
                SS.R = rb.R
            Next
        End Sub
    End Class

End Module
