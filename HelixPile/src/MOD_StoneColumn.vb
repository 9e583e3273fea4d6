' StoneColumn holds one column's geometry (diameter D, spacing S, top point x,z, length L), its
' strength settings and the SoilZone it owns. Shared helpers apply stage edits, cloning, unit
' conversion and XML reading and writing to a whole List(Of StoneColumn) by looping over each
' column's own method. WriteXMLlist wraps the columns and writes each one through WriteToXML.
' ReadXMLlist turns each "StoneColumn" node into a new column and fills it through ReadXML.
' ResetZonePoints rebuilds the zone outline from x, z, D and L, and ReturnEffectRatio supplies the
' value that ReturnHatchStyle groups into bands.
Imports System.Xml

Module MOD_StoneColumn

    Public Class StoneColumn
        Public Name As String
        ''' <summary>
        ''' D and S start at 3.0 and 10.0; SetDefault lowers them to 1.0 and 3.0 only when its
        ''' argument is above 1.
        ''' </summary>
        Public D As Double = 3.0
        Public S As Double = 10.0
        Public x, z As Double
        Public L As Double
        ''' <summary>
        ''' Chooses the branch in ReturnEffectRatio; a value other than the two constants below
        ''' makes that function return 0.
        ''' </summary>
        Public StrengthMode As Integer = Strength_ModeSimpleReplace
        Public Const Strength_ModeSimpleReplace As Integer = 0
        Public Const Strength_ModeUserPercent As Integer = 1
        Public UserPercentStrength As Double = 25.0
        ''' <summary>
        ''' Each column owns a zone, and clone gives the copy the result of MyZone.Clone instead of
        ''' the same reference.
        ''' </summary>
        Public MyZone As New SoilZone
        Public J As Double = 0.0
        Public J_MODE As Integer = 0
        Public GeosyntheticTag As String
        Public GEOTEXTILE_MODE As Integer = 0
        Public Const GEOTEXTILE_MODE_NL As Integer = 1
        Public GeosyntheticStrengthMode As Integer = 0

        ''' <summary>
        ''' Passes the stage edit on to every column's zone so their stage lists change together;
        ''' DeleteStage and InsertStage below pass the stage index MyN the same way.
        ''' </summary>
        Public Shared Sub AddStage(ByRef z As List(Of StoneColumn))
            For Each y In z
                y.MyZone.AddStage()
            Next
        End Sub
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef Z As List(Of StoneColumn))
            For Each y In Z
                y.MyZone.DeleteStage(MyN)
            Next
        End Sub
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef z As List(Of StoneColumn))
            For Each y In z
                y.MyZone.InsertStage(MyN)
            Next
        End Sub
        Public Sub SetDefault(ByVal MyU As Integer)
            If MyU > 1 Then
                D = 1.0
                S = 3.0
            End If
        End Sub
        ''' <summary>
        ''' Copies each field one by one, so a new field must also be added here or clones will hold
        ''' its default value.
        ''' </summary>
        Public Function clone() As StoneColumn
            Dim N As New StoneColumn
            N.Name = Me.Name
            N.D = Me.D
            N.S = Me.S
            N.x = Me.x
            N.z = Me.z
            N.L = Me.L
            N.MyZone = Me.MyZone.Clone()
            N.StrengthMode = Me.StrengthMode
            N.UserPercentStrength = Me.UserPercentStrength
            N.GeosyntheticTag = Me.GeosyntheticTag
            N.J_MODE = Me.J_MODE
            N.J = Me.J
            N.GeosyntheticStrengthMode = Me.GeosyntheticStrengthMode
            N.GEOTEXTILE_MODE = Me.GEOTEXTILE_MODE

            Return N
        End Function
        Public Shared Function CloneList(ByRef L As List(Of StoneColumn)) As List(Of StoneColumn)
            Dim M As New List(Of StoneColumn)
            For Each I In L
                M.Add(I.clone())
            Next
            Return M
        End Function
        ''' <summary>
        ''' Each column gets a zero-based position as its ID, converted from Integer to String for
        ''' the ID attribute.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of StoneColumn), ByRef ID As String, Optional ByRef GENNAME As String = "StoneColumnList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim ii As Integer = -1
            For Each y In L
                ii = ii + 1
                y.WriteToXML(w, ii)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L is replaced by a new list even when one is passed in, and nodes with any other name
        ''' are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of StoneColumn))
            'load L
            L = New List(Of StoneColumn)
            For Each xx As XmlNode In wn
                Select Case xx.LocalName
                    Case "StoneColumn"
                        Dim aa As New StoneColumn
                        aa.ReadXML(xx.ChildNodes)
                        L.Add(aa)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("StoneColumn")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            ' WriteElementString takes strings, so the numbers are converted implicitly with the
            ' current culture's number format.
            w.WriteElementString("D", D)
            w.WriteElementString("S", S)
            w.WriteElementString("x", x)
            w.WriteElementString("z", z)
            w.WriteElementString("L", L)
            w.WriteElementString("StrengthMode", StrengthMode)
            w.WriteElementString("UserPercentStrength", UserPercentStrength)
            Me.MyZone.WriteToXML(w, "MyZone")
            w.WriteElementString("J", J)
            w.WriteElementString("GeosyntheticTag", GeosyntheticTag)
            w.WriteElementString("J_MODE", J_MODE)
            w.WriteElementString("GeosyntheticStrengthMode", GeosyntheticStrengthMode)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Unknown element names are ignored and missing ones leave the field's default, while text
        ''' that does not convert to a number raises an InvalidCastException.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xx As Xml.XmlNode In wn
                Select Case xx.LocalName
                    Case "Name"
                        Name = xx.InnerText
                    Case "D"
                        D = xx.InnerText
                    Case "S"
                        S = xx.InnerText
                    Case "x"
                        x = xx.InnerText
                    Case "z"
                        z = xx.InnerText
                    Case "L"
                        L = xx.InnerText
                    Case "StrengthMode"
                        StrengthMode = xx.InnerText
                    Case "UserPercentStrength"
                        UserPercentStrength = xx.InnerText
                    Case "SoilZone"
                        MyZone.ReadXML(xx.ChildNodes)
                    Case "J"
                        J = xx.InnerText
                    Case "GeosyntheticTag"
                        GeosyntheticTag = xx.InnerText
                    Case "J_MODE"
                        J_MODE = xx.InnerText
                    Case "GeosyntheticStrengthMode"
                        GeosyntheticStrengthMode = xx.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Builds a rectangle of width D centred on x, running from z down to z - L; for x=5, D=2,
        ''' z=0, L=10 the corners are (4,0), (6,0), (6,-10) and (4,-10) in that order.
        ''' </summary>
        Public Sub ResetZonePoints()
            MyZone.PT.Clear()

            Dim p As New MODgraphs.Dpoint

            p.X = x - D / 2
            p.Y = z
            MyZone.PT.Add(p)
            Dim P2 As New MODgraphs.Dpoint

            p2.X = x + D / 2
            p2.Y = z
            MyZone.PT.Add(p2)
            Dim P3 As New MODgraphs.Dpoint


            p3.X = x + D / 2
            p3.Y = z - L
            MyZone.PT.Add(p3)
            Dim P4 As New MODgraphs.Dpoint

            p4.X = x - D / 2
            p4.Y = z - L
            MyZone.PT.Add(p4)

            ' Bounds must be refreshed after the points change so the zone's extents match the new
            ' outline.
            MyZone.SetMinMaxXY()
        End Sub

        ''' <summary>
        ''' Simple replace divides the column area by D*S; for D=1, S=3 that is 0.785/3 ≈ 0.262, and
        ''' user percent 25 gives 0.25.
        ''' </summary>
        Public Function ReturnEffectRatio() As Double
            Select Case StrengthMode
                Case Strength_ModeSimpleReplace
                    Dim M As Double = Math.PI * D ^ 2 / 4
                    'need to know spacing!
                    If S = 0.0 Then S = D
                    Return M / (D * S)

                Case Strength_ModeUserPercent
                    Return Me.UserPercentStrength / 100.0

            End Select
        End Function

        ''' <summary>
        ''' Returns the zero-based indices of the columns whose zone detector reports the point; an
        ''' empty input or no hits give Nothing, not an empty list.
        ''' </summary>
        Public Shared Function ReturnDetectedList(ByRef x1 As Integer, ByRef y1 As Integer, ByRef T As List(Of StoneColumn)) As List(Of Integer)
            If T.Count = 0 Then Return Nothing
            Dim L As New List(Of Integer)
            Dim ii As Integer = -1
            For Each y In T
                ii = ii + 1
                If y.MyZone.MyDetect.IsDetected(x1, y1) Then L.Add(ii)
            Next
            If L.Count > 0 Then Return L
            Return Nothing
        End Function
        Public Function ReturnHatchStyle() As Integer
            ' The ratio is turned into a percentage and placed in 10-point bands; 26.2 falls in
            ' the 20–30 band and returns 8, and anything below 20 returns 7.
            Dim k As Double = Me.ReturnEffectRatio() * 100
            If k >= 90 Then Return 17
            If k >= 80 Then Return 16
            If k >= 70 Then Return 14
            If k >= 60 Then Return 13
            If k >= 50 Then Return 12
            If k >= 40 Then Return 11
            If k >= 30 Then Return 10
            If k >= 20 Then Return 8
            Return 7


        End Function
        Public Shared Sub ModifyUnits(ByRef L As List(Of StoneColumn), ByRef U As UnitConversion, ByVal DoRound As Boolean)
            For Each x As StoneColumn In L
                x.ModifyUnits(U, DoRound)
            Next
        End Sub
        ''' <summary>
        ''' Lengths are scaled by U.L and J by U.F/U.L because it is a force per length; when
        ''' rounding, lengths keep U.rL decimals and J keeps one decimal more than U.rF.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            x = x * U.L
            L = L * U.L
            z = z * U.L
            D = D * U.L
            S = S * U.L
            J = J * (U.F / U.L)
            If DoRound Then
                x = Math.Round(x, U.rL)
                L = Math.Round(L, U.rL)
                z = Math.Round(z, U.rL)
                D = Math.Round(D, U.rL)
                S = Math.Round(S, U.rL)
                J = Math.Round(J, U.rF + 1)
            End If
            ' Any error from the zone conversion is discarded, so the column's own fields stay
            ' converted even if the zone's do not.
            Try
                MyZone.ModifyUnits(U)
            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' For non-prismatic sections D is interpolated linearly from the earlier section's D; with
        ''' previous D=1, this D=3 and percentage 0.5 the result is 2, and the value is narrowed to
        ''' Single.
        ''' </summary>
        Function getDsideWiz(ByRef nonhelicalsections As List(Of StoneColumn), Optional percentage As Single = 1, Optional previousSectionId As Integer = 0,
                             Optional isNonPrismatic As Boolean = False)
            If isNonPrismatic Then
                Return CSng(percentage * (Me.D - nonhelicalsections(previousSectionId).D) + nonhelicalsections(previousSectionId).D)
            Else
                Return Me.D
            End If
        End Function
        ''' <summary>
        ''' Same interpolation as getDsideWiz, but the earlier section comes from
        ''' Project3D.StoneColumnSections instead of a list passed in.
        ''' </summary>
        Function getDside(Optional percentage As Single = 1, Optional previousSectionId As Integer = 0,
                             Optional isNonPrismatic As Boolean = False)
            If isNonPrismatic Then
                Return CSng(percentage * (Me.D - Project3D.StoneColumnSections(previousSectionId).D) + Project3D.StoneColumnSections(previousSectionId).D)
            Else
                Return Me.D
            End If
        End Function


    End Class
End Module
