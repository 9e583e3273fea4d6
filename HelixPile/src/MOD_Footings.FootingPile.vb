' Stores where a pile sits inside a footing and reads and writes that to XML: its local offset and
' rotation, fixity, header plate size, embedment into the cap, group factors and the pile itself.
' It also rescales those values between unit systems and works out geometry from the pile head.
' That geometry is the pile tip elevation, the header plate outline and points along the inclined
' pile, each turned by the footing rotation plus the pile's own local rotation. PerimeterWall
' holds a wall segment between two nodes with its results, and gives the segment's direction and
' normal angles.
Imports System.Drawing.Drawing2D
Imports System.Numerics
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_PYZ_GroupFactors
Imports MathNet.Numerics.LinearAlgebra.Solvers
Imports MathNet.Numerics.Optimization.LineSearch
Imports Microsoft.Office.Interop.Word
Imports TriangleNet.Meshing
Imports HelixPile.MODgraphs
Imports HelixPile.MODprojectInfo
Imports System.Drawing
Imports HelixPile.MOD_PileClass
Imports HelixPile.MOD_PileResults
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_EletClass
Imports HelixPile.MOD_PointLoadClass
Imports HelixPile.MOD_BlockLoadClass
Imports HelixPile.MOD_Enums
Imports HelixPile.MOD_AxialLoadDeflectionClass
Imports HelixPile.MOD_SeismicResults
Imports HelixPile.MOD_SeismicLoadClass
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_Loads
Imports HelixPile.MOD_3D_Graphics
Imports HelixPile.MOD_BoundaryCond
Imports HelixPile.MOD_3D_Obj
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_3D_DesignSection
Imports ETABSv1.cEtabsObjectControl
Imports System.Windows.Forms.LinkLabel
Imports HelixPile.Mod_Graphics
Imports OpenTK.GLControl
Imports HelixPile.MOD_PileCalcs

Partial Module MOD_Footings
    Partial Public Class FootingPile

#Region "I/O"
        ''' <summary>
        ''' Clears the target list first, so the result holds only the piles under this node. Each
        ''' "FootingPile" child becomes a new FootingPile filled by ReadFromXML, and other child
        ''' names are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNode, ByRef L As List(Of FootingPile))
            L.Clear()

            For Each xx As Xml.XmlNode In wn.ChildNodes
                Select Case xx.LocalName
                    Case "FootingPile"
                        Dim MyFootingPile As New FootingPile
                        MyFootingPile.ReadFromXML(xx)
                        L.Add(MyFootingPile)
                End Select
            Next

        End Sub
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter)
            ' The pile name is written as the ID attribute. The numbers and flags are written
            ' through VB's implicit conversion to text.
            w.WriteStartElement("FootingPile")
            w.WriteAttributeString("ID", MyPile.MyPile.Name)
            w.WriteElementString("localX", localX)
            w.WriteElementString("localY", localY)
            w.WriteElementString("localROT", localROT)
            w.WriteElementString("PileIsFixed", PileIsFixed)
            w.WriteElementString("UseHeaderPlate", UseHeaderPlate)
            w.WriteElementString("EmbedmentIntoCap", EmbedmentIntoCap)
            w.WriteElementString("PlateB", PlateB)
            w.WriteElementString("PlateT", PlateT)

            Me.UserPY.WriteToXML(w, "UserGroupFactors")

            MyPile.MyPile.WriteToXML(w, MyPile.MyPile.Name)
            w.WriteEndElement()
        End Sub
        Public Sub ReadFromXML(ByRef XL As Xml.XmlNode)
            ' Matches child elements by name, so their order does not matter. Any element that is
            ' missing leaves its field at the current value, and unknown elements are ignored. The
            ' "HelicalPile" element is read into the pile already held in MyPile rather than into
            ' a new object.
            For Each xx As Xml.XmlNode In XL.ChildNodes
                Select Case xx.LocalName
                    Case "localX"
                        localX = xx.InnerText
                    Case "localY"
                        localY = xx.InnerText
                    Case "localROT"
                        localROT = xx.InnerText
                    Case "UseHeaderPlate"
                        UseHeaderPlate = xx.InnerText
                    Case "PlateB"
                        PlateB = xx.InnerText
                    Case "PlateT"
                        PlateT = xx.InnerText
                    Case "EmbedmentIntoCap"
                        EmbedmentIntoCap = xx.InnerText
                    Case "HelicalPile"
                        MyPile.MyPile.ReadFromXML(xx)
                    Case "PileIsFixed"
                        PileIsFixed = xx.InnerText
                    Case "PYgroupFactors"
                        Me.UserPY.ReadFromXML(xx)
                End Select
            Next

        End Sub
#End Region
#Region "Presentation"
        Public Function GetPileName() As String
            ' Helical piles are named from the anchor list by index. Other piles are named from
            ' the section of their first element. Any exception, such as an index out of range,
            ' gives "N/A".
            Try
                If MyPile.IsHelical Then
                    Return HelicalAnchors(MyPile.MyPile.Index).Name
                Else
                    Return NonHelicalSections(MyPile.MyPile.Li(0).NonHelicalIndex).Name
                End If
            Catch ex As Exception
                Return "N/A"
            End Try

        End Function
        Public Function GetPileTipElevation() As Double
            Dim L As Double = MyPile.MyPile.GetLength
            ' Drops the head elevation by the vertical part of the pile length. For example, L =
            ' 20 at an angle of 60° gives a tip 20·sin60° ≈ 17.32 below the head.
            Return MyPile.Z - L * Math.Sin(RAD(MyPile.MyPile.Angle))
        End Function
        Public Sub modifyunits(ByRef Utemp As ModMain.UnitConversion, ByRef DoRound As Boolean, ByRef DS As MOD_DesignSection.DesignSection)
            ' Plan offsets use the length factor, while embedment and plate sizes use the D factor
            ' and its own rounding digits.
            localX *= Utemp.L
            localY *= Utemp.L

            MyPile.ModifyUnits(Utemp, DoRound, DS)

            EmbedmentIntoCap *= Utemp.D
            ' Plate sizes are scaled only when positive, so zero or negative values pass through
            ' unchanged.
            If PlateB > 0 Then PlateB *= Utemp.D
            If PlateT > 0 Then PlateT *= Utemp.D

            If DoRound Then
                EmbedmentIntoCap = Math.Round(EmbedmentIntoCap, Utemp.rD)
                ' After rounding, any negative embedment is set to exactly -1. This only happens
                ' when DoRound is set.
                If EmbedmentIntoCap < 0 Then EmbedmentIntoCap = -1
                If PlateB > 0 Then PlateB = Math.Round(PlateB, Utemp.rD)
                If PlateT > 0 Then PlateT = Math.Round(PlateT, Utemp.rD)
            End If
        End Sub
        Public Sub DrawPlanShearReaction(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByVal Xo As Double, ByVal Yo As Double, ByRef MyI As ProjectInformation, Optional ByVal FootingTHETA As Double = 0)
            Dim Fxy As MOD_HelicalPileResults.PYpileResult = MyPile.MyRes.StressPoints(MyN).PYpileRES3D(0)

        End Sub

#End Region
        Public Function ReturnHeaderPlateCoordinatePath(ByRef MyI As ProjectInformation, ByVal IsCompression As Boolean, ByRef THETAfootDEG As Double) As List(Of MOD_RC_Slab.Node3D)
            Dim rtn As New List(Of MOD_RC_Slab.Node3D)

            ' b is half the plate width, converted by ConvDX into the units of the pile
            ' coordinates. For example, PlateB = 12 with ConvDX = 1/12 gives b = 0.5.
            Dim b As Double = PlateB * MyI.ConvDX / 2
            Dim z As Double = MyPile.Z()

            ' With embedment, the outline is raised from the pile head into the cap. For
            ' compression it is raised further by the plate thickness.
            If EmbedmentIntoCap > 0 Then
                z += EmbedmentIntoCap * MyI.ConvDX
                If IsCompression Then z += PlateT * MyI.ConvDX
            End If


            'If CAP IS ROTATED 
            Dim thetaRAD As Double = RAD(THETAfootDEG + Me.localROT)

            Dim n As MOD_RC_Slab.Node3D

            ' The four corners go (-b,-b), (-b,+b), (+b,+b), (+b,-b) around the pile head, in
            ' order, to form a path around the square.
            n = New MOD_RC_Slab.Node3D
            n.X = MyPile.X - b : n.Y = MyPile.Y - b : n.Z = z
            rtn.Add(n)
            n = New MOD_RC_Slab.Node3D
            n.X = MyPile.X - b : n.Y = MyPile.Y + b : n.Z = z
            rtn.Add(n)
            n = New MOD_RC_Slab.Node3D
            n.X = MyPile.X + b : n.Y = MyPile.Y + b : n.Z = z
            rtn.Add(n)
            n = New MOD_RC_Slab.Node3D
            n.X = MyPile.X + b : n.Y = MyPile.Y - b : n.Z = z
            rtn.Add(n)


            ' The square is turned about the pile head by the footing angle plus the local
            ' rotation. At 0 the axis-aligned corners are kept.
            If thetaRAD <> 0 Then
                Rotate_CoordinatesMult(rtn, MyPile.X, MyPile.Y, thetaRAD)
            End If

            Return rtn
        End Function
        ''' <summary>
        ''' Walks a length L down the pile from its head. The horizontal part L·cos(angle) is taken
        ''' in the negative direction of the combined rotation, and Z falls by L·sin(angle). At an
        ''' angle of 90°, X and Y stay at the head and Z = head Z − L.
        ''' </summary>
        Public Function GetNodePositionAtLength(ByRef FOOTING_THETA_DEG As Double, ByRef L As Double) As NODE
            Dim THETA_RAD As Double = RAD(Me.localROT + FOOTING_THETA_DEG)

            Dim ret As New NODE
            ret.X = MyPile.X - L * Math.Cos(RAD(MyPile.Angle)) * Math.Cos(THETA_RAD)
            ret.Y = MyPile.Y - L * Math.Cos(RAD(MyPile.Angle)) * Math.Sin(THETA_RAD)
            ret.Z = MyPile.Z - L * Math.Sin(RAD(MyPile.Angle))

            Return ret
        End Function
    End Class

    ''' <summary>
    ''' A wall segment from N1 to N2, with the results computed for it in RES.
    ''' </summary>
    Public Class PerimeterWall
        Public N1 As New NODE
        Public N2 As New NODE
        Public RES As New List(Of MOD_WallResults.WallResults)
        Public Function GetAngle() As Double
            Return FindAnglefromX(Me.N1, N2)
        End Function
        Public Function GetNormalAngle() As Double
            ' Subtracts π/2 from the N1→N2 direction angle, giving the normal turned 90° clockwise
            ' from the wall direction.
            Return FindAnglefromX(Me.N1, N2) - Math.PI / 2
        End Function
        Public Function GetNormalAngleDEG() As Double
            Return DEG(FindAnglefromX(Me.N1, N2) - Math.PI / 2)
        End Function
    End Class

End Module
