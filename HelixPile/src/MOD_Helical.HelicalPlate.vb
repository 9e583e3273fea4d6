' Holds helical plate geometry, draws plates on a pile plot, stores per-stage plate results, and
' maps pile installation methods between names and integer codes. Helical_Plate keeps a plate's
' dimensions and a Shape code. It converts units, saves itself as a delimited text line or as XML,
' copies itself, and gives a net bearing area and a perimeter by shape. HelicPlatePositioned and
' HelicPlateResults each draw a plate as one line segment tilted by the pile angle.
' HelicPlateResults keeps stage-indexed arrays, and RedimStages must size them on both objects
' before CopyStageResults indexes them.
Imports System.Data.SqlClient
Imports HelixPile.ModMain
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Pyles
Imports HelixPile.MODsoils
Imports HelixPile.MOD_SPT
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MODgraphs
Imports GrapheCompLib
Imports HelixPile.MODmath
Imports HelixPile.MOD_cross_section_new
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MODDesign_code
Imports System.Text.Json
Imports System.Xml

Partial Module MOD_Helical
    ''' <summary>
    ''' H is set to Nothing before the import, so whatever the caller's array held is dropped and
    ''' the array ends up as Import_Magnum leaves it, using the project's unit system.
    ''' </summary>
    Public Sub SetOnlyMagnum(ByRef H As Helical_Anchor())
        Dim UnitSys As Integer = MOD_3D_Project.GeneralInfo().UnitSystem
        H = Nothing
        Import_Magnum(H, UnitSys)
    End Sub
    ''' <summary>
    ''' Clamps every pile support's index into 0..MaxIndex. For example, with MaxIndex 4 an index of
    ''' 7 becomes 4 and -2 becomes 0. With no anchors GetUpperBound gives -1, and because Max runs
    ''' after Min the index still ends at 0.
    ''' </summary>
    Public Sub CheckAllHelicalPileIndexes(ByRef DS As DesignSection())
        Dim MaxIndex As Integer = MOD_3D_Project.HelicalAnchors().GetUpperBound(0)
        For i As Integer = 0 To DS.GetUpperBound(0)
            For j As Integer = 0 To DS(i).PileSupports.Count - 1
                DS(i).PileSupports(j).MyPile.Index = Math.Min(MaxIndex, DS(i).PileSupports(j).MyPile.Index)
                DS(i).PileSupports(j).MyPile.Index = Math.Max(DS(i).PileSupports(j).MyPile.Index, 0)
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' A single helix plate: S, Dh, Th and Pitch are lengths, Qs and QsAll are forces,
    ''' AhelixEffective is an area, and Shape selects which of Dh, B and Bext enter the area and
    ''' perimeter.
    ''' </summary>
    Public Class Helical_Plate
        Public S As Double
        Public Dh As Double
        Public Th As Double
        Public Qs, QsAll, AhelixEffective As Double
        Public Pitch As Double
        Public IsConcrete As Boolean
        'NEW
        Public Shape As Integer
        ''' <summary>
        ''' Shape codes shared by RecalculateArea, ReturnPerimeter and the XML Shape element;
        ''' HelicPlatePositioned repeats the same values.
        ''' </summary>
        Public Const SHAPE_CIRCULAR = 0
        Public Const SHAPE_SQUARE = 1
        Public Const SHAPE_RECT = 2
        Public Const SHAPE_RECT_TWOBLADE = 3
        ''' <summary>
        ''' B is used by the rectangular and two-blade shapes, and Bext only by the two-blade shape;
        ''' H is only scaled, copied and saved here.
        ''' </summary>
        Public H, B, Bext As Double
        ''' <summary>
        ''' Defaults: Dh 8 with S three times Dh (24), a circular shape, and H, B, Bext at zero with
        ''' IsConcrete False.
        ''' </summary>
        Public Sub New()
            Me.Dh = 8
            Me.S = Me.Dh * 3

            Me.Th = 0.5
            Me.Qs = 80
            Me.QsAll = 40
            Me.AhelixEffective = 1.0
            Me.Pitch = 3
            Me.Shape = Helical_Plate.SHAPE_CIRCULAR

        End Sub
        ''' <summary>
        ''' Any Shape other than circular counts as rectangular, including square, two-blade and any
        ''' unknown code.
        ''' </summary>
        Public Function IsRectangular() As Boolean
            'NEW
            If Me.Shape = Helical_Plate.SHAPE_CIRCULAR Then
                Return False
            Else
                Return True
            End If
        End Function
        '*********************************
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Me.S *= U.L
            Me.Dh *= U.Dx
            Me.Th *= U.Dx
            Me.Pitch *= U.Dx
            Me.AhelixEffective *= (U.L ^ 2.0)
            Me.Qs *= U.F
            Me.QsAll *= U.F
            'NEW
            Me.H *= U.D
            Me.B *= U.D
            Me.Bext *= U.D
            If DoRound = True Then
                Me.S = Math.Round(Me.S, U.rL)
                Me.Dh = Math.Round(Me.Dh, U.rDx)
                Me.Th = Math.Round(Me.Th, U.rDx)
                Me.AhelixEffective = Math.Round(Me.AhelixEffective, U.rL * 2)
                Me.Pitch = Math.Round(Me.Pitch, U.rDx)
                Me.Qs = Math.Round(Me.Qs, U.rF)
                Me.QsAll = Math.Round(Me.QsAll, U.rF)
                'NEW
                Me.H = Math.Round(Me.H, U.rD)
                Me.B = Math.Round(Me.B, U.rD)
                Me.Bext = Math.Round(Me.Bext, U.rD)
            End If
        End Sub
        ''' <summary>
        ''' Fields are written in a fixed order, each followed by D, and Pitch closes the record
        ''' with CRLF. From 8.18 two booleans are inserted before Pitch, so only whether Shape is
        ''' nonzero is kept; Shape, H, B and Bext are not written.
        ''' </summary>
        Public Function ToString(ByRef D As String, ByRef MyVER As Double) As String
            'NEW
            'The functions has been modified in VER 8.16
            Dim text As String
            text = ""
            text += Me.Dh & D
            text += Me.S & D
            text += Me.Th & D
            text += Me.Qs & D
            text += Me.QsAll & D
            text += Me.AhelixEffective & D
            'NEW
            If MyVER >= 8.18 Then
                text += Me.IsRectangular() & D
                text += Me.IsConcrete & D
            End If
            text += Me.Pitch & vbCrLf

            Return text
        End Function
        ''' <summary>
        ''' Reads the fields in exactly the order ToString writes them for the same MyVER, passing
        ''' nST by reference to each GetTextToCharNew call; Pitch is read up to Chr(13), the CR of
        ''' the record's CRLF. The function always returns Nothing.
        ''' </summary>
        Public Function FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            'NEW
            'The functions has been modified in VER 8.16
            Me.Dh = GetTextToCharNew(e1, nST, D)
            Me.S = GetTextToCharNew(e1, nST, D)
            Me.Th = GetTextToCharNew(e1, nST, D)
            Me.Qs = GetTextToCharNew(e1, nST, D)
            Me.QsAll = GetTextToCharNew(e1, nST, D)
            Me.AhelixEffective = GetTextToCharNew(e1, nST, D)
            'NEW
            Me.Shape = SHAPE_CIRCULAR
            If MyVER >= 8.18 Then
                Dim A1 As Boolean = GetTextToCharNew(e1, nST, D)
                If A1 = True Then Me.Shape = SHAPE_RECT
                Me.IsConcrete = GetTextToCharNew(e1, nST, D)
            Else
                Me.IsConcrete = False
            End If
            Me.Pitch = GetTextToCharNew(e1, nST, Chr(13))
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes every field, including the Shape code and H, B, Bext, as child elements of one
        ''' HelicalPlate element carrying the given ID; values go through VB's implicit string
        ''' conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            x.WriteStartElement("HelicalPlate")
            x.WriteAttributeString("ID", ID)

            'Section geometry
            x.WriteElementString("S", Me.S)
            x.WriteElementString("Dh", Me.Dh)
            x.WriteElementString("Th", Me.Th)
            x.WriteElementString("Qs", Me.Qs)
            x.WriteElementString("QsAll", Me.QsAll)
            x.WriteElementString("AhelixEffective", Me.AhelixEffective)
            x.WriteElementString("Pitch", Me.Pitch)
            x.WriteElementString("IsConcrete", Me.IsConcrete)

            x.WriteElementString("Shape", Me.Shape)

            x.WriteElementString("H", Me.H)
            x.WriteElementString("B", Me.B)
            x.WriteElementString("Bext", Me.Bext)

            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Matches child elements by name in any order, ignores unknown names and leaves fields
        ''' with no element unchanged. The legacy IsRectangular element maps True to SHAPE_RECT. If
        ''' both it and Shape appear, whichever comes later wins.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xL As XmlNode)
            Dim x1 As XmlNode
            For Each x1 In xL.ChildNodes
                Select Case x1.LocalName
                    Case "S"
                        Me.S = x1.InnerText
                    Case "Dh"
                        Me.Dh = x1.InnerText
                    Case "Th"
                        Me.Th = x1.InnerText
                    Case "Qs"
                        Me.Qs = x1.InnerText
                    Case "QsAll"
                        Me.QsAll = x1.InnerText
                    Case "AhelixEffective"
                        Me.AhelixEffective = x1.InnerText
                    Case "Pitch"
                        Me.Pitch = x1.InnerText
                    Case "IsRectangular"
                        Dim A1 As Boolean = x1.InnerText
                        Me.Shape = SHAPE_CIRCULAR 'Defaulr value
                        If A1 = True Then
                            Me.Shape = SHAPE_RECT
                        End If
                    Case "IsConcrete"
                        Me.IsConcrete = x1.InnerText
                    Case "Shape"
                        Me.Shape = x1.InnerText
                    Case "H"
                        Me.H = x1.InnerText
                    Case "B"
                        Me.B = x1.InnerText
                    Case "Bext"
                        Me.Bext = x1.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Because H2 is ByRef, a target passed as Nothing is replaced by a new plate that the
        ''' caller receives.
        ''' </summary>
        Public Sub CopyTo(ByRef H2 As Helical_Plate)
            If H2 Is Nothing Then H2 = New Helical_Plate
            H2.S = Me.S
            H2.Dh = Me.Dh
            H2.Th = Me.Th
            H2.Qs = Me.Qs
            H2.QsAll = Me.QsAll
            H2.AhelixEffective = Me.AhelixEffective
            H2.Pitch = Me.Pitch
            H2.IsConcrete = Me.IsConcrete

            H2.H = Me.H
            H2.B = Me.B
            H2.Bext = Me.Bext
            H2.Shape = Me.Shape
        End Sub
        '#After Version 8.17.4 this function has been modified
        Public Function RecalculateArea(ByRef Dpipe As Double, ByRef MyI As ProjectInformation, Optional ByVal Ashaft As Double = -1) As Double
            ' Net plate area is the shape's gross area minus the shaft area, scaled by ConvDX
            ' squared, clamped at zero and rounded.
            Dim Ashaft1 As Double
            Dim TotalArea As Double
            ' Without a positive Ashaft the shaft is a full circle of diameter Dpipe. For example,
            ' Dpipe 2 gives about 3.14, and a circular Dh of 8 gives 50.27 − 3.14 = 47.12 when
            ' ConvDX is 1.
            Ashaft1 = Math.PI * 0.5 ^ 2.0 * Dpipe ^ 2.0 'Just for robastness
            If Ashaft > 0 Then Ashaft1 = Ashaft
            ' Rectangular uses Dh·B, square uses Dh², and two-blade uses Dh times the mean of B
            ' and Bext; an unknown Shape leaves TotalArea at 0.
            Select Case Me.Shape
                Case Helical_Plate.SHAPE_CIRCULAR
                    TotalArea = (MyI.ConvDX ^ 2.0) * (Math.PI * 0.5 ^ 2.0 * Me.Dh ^ 2.0 - Ashaft1)
                Case Helical_Plate.SHAPE_RECT
                    TotalArea = (Me.Dh * Me.B - Ashaft1) * (MyI.ConvDX ^ 2.0)
                Case Helical_Plate.SHAPE_SQUARE
                    'For square plate
                    TotalArea = (Me.Dh ^ 2.0 - Ashaft1) * (MyI.ConvDX ^ 2.0)
                Case Helical_Plate.SHAPE_RECT_TWOBLADE
                    'For rectangular two blade plate
                    TotalArea = (1 * (Me.Bext + Me.B) * 0.5 * Me.Dh - Ashaft1) * (MyI.ConvDX ^ 2.0)
            End Select

            ' Clamping at zero covers a shaft area larger than the plate's gross area; the result
            ' is then rounded to one digit more than RoundA.
            TotalArea = Math.Max(TotalArea, 0)
            'Because to reach zero the Ashaft value can't be the exact value of D end ***** Tested and needed
            TotalArea = Math.Round(TotalArea, MyI.RoundA + 1)
            Return TotalArea
        End Function
        ''' <summary>
        ''' Perimeter by shape, scaled by ConvDX; an unknown Shape returns 0.
        ''' </summary>
        Public Function ReturnPerimeter(ByRef MyI As ProjectInformation) As Double
            Dim TotalPerimeter As Double
            Select Case Me.Shape
                Case Helical_Plate.SHAPE_CIRCULAR
                    'Calculation with perimeter (needed for min center to center distance)
                    TotalPerimeter = MyI.ConvDX * Math.PI * (Me.Dh)
                Case Helical_Plate.SHAPE_SQUARE
                    TotalPerimeter = 4.0 * Me.Dh * (MyI.ConvDX)
                Case Helical_Plate.SHAPE_RECT
                    TotalPerimeter = 2.0 * (Me.Dh + Me.B) * (MyI.ConvDX)
                Case Helical_Plate.SHAPE_RECT_TWOBLADE
                    TotalPerimeter = (Me.Dh * Me.B + Me.Dh * Me.Bext) * MyI.ConvDX
                Case Else
                    TotalPerimeter = 0
            End Select
            Return TotalPerimeter
        End Function

    End Class
    ''' <summary>
    ''' A plate placed at coordinates X, Y, Z with its own copy of the shape fields, used for
    ''' drawing.
    ''' </summary>
    Public Class HelicPlatePositioned
        Public Z, X, Y As Double
        Public IsVirtualPlate As Boolean = False
        Public D As Double
        Public T, Pitch, Ah As Double
        'NEW
        Public Shape As Integer
        Public Const SHAPE_CIRCULAR = 0
        Public Const SHAPE_SQUARE = 1
        Public Const SHAPE_RECT = 2
        Public Const SHAPE_RECT_TWOBLADE = 3
        Public IsRectangular As Boolean
        Public H, B, Bext As Double
        ''' <summary>
        ''' Draws the plate as a segment centred on its plotted position. Half of Pitch and half of
        ''' the drawn width are rotated by the pile angle. With SFx = SFy = 10, ConvDX 1, Pitch 3, D
        ''' 8 and angle 0, hY = 15 and hX = 40, so the segment runs from (xC−15, yC−40) to (xC+15,
        ''' yC+40).
        ''' </summary>
        Public Sub Draw(ByRef MyN As Integer,
                        ByRef g As Graphics,
                        ByRef H As Helical_Pile,
                            Xo As Integer,
                            Yo As Integer,
                            ByRef MyG As GraphSetting,
                        MyI As ProjectInformation,
                        MyPen As Pen)
            Dim hY, hX, w As Double
            Dim x1, x2, y1, y2 As Integer

            Dim SFx, SFy, angle As Double
            SFx = MyG.ScaleX
            SFy = MyG.ScaleY
            angle = H.Angle * Math.PI / 180.0
            Dim myD As Double = Me.D
            Select Case Me.Shape
                Case SHAPE_RECT_TWOBLADE
                    ' For two-blade plates, the larger of Bext and B replaces D as the drawn
                    ' width.
                    myD = Math.Max(Me.Bext, Me.B)
            End Select

            'Added ver 8.16.9 to simplify plotting for isRectangualr Shape
            hY = 0.5 * SFy * Me.Pitch * MyI.ConvDX * Math.Cos(angle) +
            0.5 * SFx * myD * MyI.ConvDX * Math.Sin(angle)

            hX = 0.5 * SFy * Me.Pitch * MyI.ConvDX * Math.Sin(angle) +
            0.5 * SFx * myD * MyI.ConvDX * Math.Cos(angle)
            ' The line is never thinner than 2 pixels.
            w = Math.Max(2, SFx * Me.T * MyI.ConvDX)

            '2017-04-23 item modified to fit the new plot scale definition
            'NEW - RECTANGULAR PLATES
            Dim xC As Integer = Xo + (Me.X - MyG.Xmin) * SFx
            Dim yC As Integer = Yo + (MyG.Ymax - Me.Z) * SFy
            x1 = xC - hY
            y1 = yC - hX
            x2 = xC + hY
            y2 = yC + hX
            ' The width is set on the caller's pen and stays changed after the call.
            MyPen.Width = w
            g.DrawLine(MyPen, x1, y1, x2, y2)

        End Sub

    End Class
    Partial Public Class HelicPlateResults
        ''' <summary>
        ''' Geometry of one plate plus arrays indexed by analysis stage, filled elsewhere and sized
        ''' by RedimStages.
        ''' </summary>
        Public Z, X, Y As Double
        Public D As Double
        Public T As Double
        Public Pitch As Double
        Public Ah As Double
        Public IsRectangular As Boolean, DoNotConsiderInCylinder As Boolean = False
        Public H As Double

        Public CAPGEO() As Double
        Public CAPGEOULT() As Double
        Public CAPGEO_TENS() As Double
        Public CAPGEOULT_TENS() As Double
        Public CAPSTR() As Double
        Public V_SVE() As Double
        Public c() As Double, nQ() As Double, PHI() As Double, MySL() As Soil
        Public Esoil() As Double
        Public Gsoil() As Double
        Public MyNSPT() As Double
        Public MyNSPT_TENS() As Double
        Public MyXML() As MyXML_Result
        Public MyPY() As PYresponse
        Public MyPYtension() As PYresponse

        '**********************************************
        Public Sub RedimStages(ByRef n As Integer)
            ' Each ReDim gives indices 0..n, so n + 1 stages, and discards earlier contents.
            ReDim Me.CAPGEO(n)
            ReDim Me.CAPGEOULT(n)
            ReDim Me.CAPGEO_TENS(n)
            ReDim Me.CAPGEOULT_TENS(n)
            ReDim Me.CAPSTR(n)
            ReDim Me.V_SVE(n)
            ReDim Me.c(n)
            ReDim Me.nQ(n)
            ReDim Me.PHI(n)
            ReDim Me.MySL(n)
            ReDim Me.Esoil(n)
            ReDim Me.Gsoil(n)
            ReDim Me.MyNSPT(n)
            ReDim Me.MyNSPT_TENS(n)
            ReDim Me.MyXML(n)
            ReDim Me.MyPY(n)
            ReDim Me.MyPYtension(n)
            ' Each stage gets a fresh soil and XML result, and both SPT values start at -1; the
            ' other numeric arrays stay at 0.
            For ii = 0 To n
                Me.MySL(ii) = New Soil(False)
                MyNSPT(ii) = -1
                Me.MyNSPT_TENS(ii) = -1
                Me.MyXML(ii) = New MyXML_Result
            Next ii
        End Sub
        ''' <summary>
        ''' Copies stage n from this object into h, so both must already have arrays covering n and
        ''' a soil object at h.MySL(n). MyXML is assigned directly, while soil and P-Y data go
        ''' through their own copy routines.
        ''' </summary>
        Public Sub CopyStageResults(ByRef h As HelicPlateResults, ByRef n As Integer)
            h.CAPGEO(n) = Me.CAPGEO(n)
            h.CAPGEOULT(n) = Me.CAPGEOULT(n)
            h.CAPGEO_TENS(n) = Me.CAPGEO_TENS(n)
            h.CAPGEOULT_TENS(n) = Me.CAPGEOULT_TENS(n)
            h.CAPSTR(n) = Me.CAPSTR(n)
            h.V_SVE(n) = Me.V_SVE(n)
            h.c(n) = Me.c(n)
            h.nQ(n) = Me.nQ(n)
            h.PHI(n) = Me.PHI(n)
            Me.MySL(n).CopyTo(h.MySL(n), False, False)
            h.Esoil(n) = Me.Esoil(n)
            h.Gsoil(n) = Me.Gsoil(n)
            h.MyNSPT(n) = Me.MyNSPT(n)
            h.MyNSPT_TENS(n) = Me.MyNSPT_TENS(n)
            h.MyXML(n) = Me.MyXML(n)
            MOD_HelicalPileResults.CopyPYresponse(Me.MyPY(n), h.MyPY(n))
            MOD_HelicalPileResults.CopyPYresponse(Me.MyPYtension(n), h.MyPYtension(n))
        End Sub

        ''' <summary>
        ''' Same drawing as HelicPlatePositioned.Draw, except that D is always the width and the
        ''' origin comes from MyI.Left and MyI.Top rather than the graph settings.
        ''' </summary>
        Public Sub Draw(ByRef MyN As Integer,
                        ByRef g As Graphics,
                        ByRef H As Helical_Pile,
                            Xo As Integer,
                            Yo As Integer,
                            ByRef MyG As GraphSetting,
                        MyI As ProjectInformation,
                        MyPen As Pen)
            Dim hY, hX, w As Double
            Dim x1, x2, y1, y2 As Integer
            Dim SFx, SFy, angle As Double
            SFx = MyG.ScaleX
            SFy = MyG.ScaleY
            angle = H.Angle * Math.PI / 180.0

            hY = 0.5 * SFy * Pitch * MyI.ConvDX * Math.Cos(angle) +
            0.5 * SFx * D * MyI.ConvDX * Math.Sin(angle)

            hX = 0.5 * SFy * Pitch * MyI.ConvDX * Math.Sin(angle) +
            0.5 * SFx * D * MyI.ConvDX * Math.Cos(angle)

            w = Math.Max(2, SFx * Me.T * MyI.ConvDX)

            '2017-04-23 item modified to fit the new plot scale definition
            Dim xC As Integer = Xo + (Me.X - MyI.Left) * SFx
            Dim yC As Integer = Yo + (MyI.Top - Me.Z) * SFy
            x1 = xC - hY
            y1 = yC - hX
            x2 = xC + hY
            y2 = yC + hX
            MyPen.Width = w
            g.DrawLine(MyPen, x1, y1, x2, y2)

        End Sub

    End Class


    ''' <summary>
    ''' Maps an installation-method code to its display name; -1 is helical and any code without a
    ''' case, 0 included, gives "Not defined".
    ''' </summary>
    Public Function GetPileTypeDescription(ByRef PileInstallMethod As Integer) As String
        Select Case PileInstallMethod
            Case -1
                Return "Helical"
            Case 3
                Return "Caisson"
            Case 5
                Return "CFA"
            Case 1
                Return "Drilled"
            Case 2
                Return "Driven"
            Case 4
                Return "Micropile"
            Case 6
                Return "Drill in Displacement"
            Case Else
                Return "Not defined"
        End Select

    End Function
    ''' <summary>
    ''' Inverse of GetPileTypeDescription, ignoring case through ToLower; every name it returns
    ''' except "Not defined" maps back to its code. Unknown text gives 0, and a Nothing argument
    ''' throws on ToLower.
    ''' </summary>
    Public Function EncodeInstallationMethod(method As String) As Integer
        Select Case method.ToLower()
            Case "drilled"
                Return 1
            Case "driven"
                Return 2
            Case "caisson"
                Return 3
            Case "cfa"
                Return 5
            Case "micropile"
                Return 4
            Case "drill in displacement"
                Return 6
            Case "helical"
                Return -1
            Case Else
                Return 0
        End Select
    End Function

End Module
