' Saves a wall's fields and restores them in two forms: a delimited text record and an XML
' element, alongside unit conversion, plan length and critical strain lookup. ToString appends
' fields in a fixed order, and String_ToBuildingWall reads them back in that same order through a
' shared cursor n. The version number changes the record layout in both directions, so the writer
' and reader must be kept in step. WriteToXML writes one named child per field, and ReadToXML
' matches children by name, so their order does not matter there.
Option Explicit On
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DeepEx

Partial Module MOD_Buildings


    Partial Public Class BuildingWall

        ''' <summary>
        ''' Appends to e rather than replacing it. The first field is the upper bound of IsActive,
        ''' and most fields end with DIVS. zb, the color and each IsActive entry end with vbNewLine
        ''' instead, and String_ToBuildingWall depends on exactly this mix.
        ''' </summary>
        Public Sub ToString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double)

            Dim I As Integer
            Dim j As Integer
            Dim s As String
            Dim bIsOnlyTemperature As Boolean
            Dim bIsWorplantotemp As Boolean
            Dim bIsWorking As Boolean


            ' Maps IsLocationType onto three flags for the old layout. Any value other than 0, 1
            ' or 2 leaves all three False.
            Select Case IsLocationType
                Case 2
                    bIsOnlyTemperature = True
                Case 1
                    bIsWorplantotemp = True
                Case 0
                    bIsWorking = True
            End Select


            ' UBound throws when IsActive has never been sized. In that case -1 is written, and
            ' the reader then skips both the ReDim and the entry loop.
            Try
                j = UBound(IsActive)
            Catch ex As Exception
                j = -1
            End Try

            e = e & CStr(j) & DIVS
            e = e & CStr(DENS) & DIVS
            e = e & CStr(H) & DIVS


            ' Up to 12.78 the record holds three Boolean flags. Later versions hold IsLocationType
            ' and LoadBearingType as integers instead. For example, 12.80 writes the integer pair
            ' but no eCrit line.
            If MyVER <= 12.78 Then
                e = e & CStr(bIsOnlyTemperature) & DIVS
                e = e & CStr(bIsWorplantotemp) & DIVS
                e = e & CStr(bIsWorking) & DIVS
            Else
                e = e & CStr(IsLocationType) & DIVS
                e = e & CStr(LoadBearingType) & DIVS
            End If

            e = e & CStr(Load_I) & DIVS
            e = e & CStr(Load_J) & DIVS
            e = e & CStr(Load_K) & DIVS
            e = e & CStr(Load_Index) & DIVS
            e = e & CStr(LoadsType) & DIVS
            e = e & CStr(PERcentOpen) & DIVS
            e = e & CStr(T) & DIVS
            e = e & CStr(Type) & DIVS
            e = e & CStr(USE_MAT) & DIVS
            e = e & CStr(W) & DIVS
            e = e & CStr(xb1) & DIVS
            e = e & CStr(xb2) & DIVS
            e = e & CStr(yb1) & DIVS
            e = e & CStr(yb2) & DIVS

            ' zb closes the first line with vbNewLine, and the color sits on its own line.
            e = e & CStr(zb) & vbNewLine
            e = e & CStr(MyColor.ToArgb) & vbNewLine

            ' The material block is inserted between the color and the IsActive lines.
            ' String_ToMaterial must read it at the same point.
            s = Material_ToString(MAT, DIVS, MyVER)
            e = e & s
            If (j >= 0) Then
                For I = 0 To j
                    e = e & CStr(IsActive(I)) & vbNewLine

                Next I
            End If

            ' Records from 12.81 onward add one more line holding eCrit and MatCritIndex.
            If MyVER >= 12.81 Then
                e = e & CStr(eCrit) & DIVS & CStr(MatCritIndex) & vbNewLine
            End If

        End Sub
        ''' <summary>
        ''' Parses a record written by ToString, starting at index n. After each field, n moves past
        ''' the value plus one character, so DIVS is assumed to be one character long. For example,
        ''' with e = "3;2.5;…" and n = 0: pos = 1, s = "3", jai = 3, and n becomes 2.
        ''' </summary>
        Public Sub String_ToBuildingWall(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)

            Dim I As Integer
            Dim pos As Integer
            Dim s As String
            Dim jai As Integer
            Dim bIsOnlyTemperature As Boolean
            Dim bIsWorplantotemp As Boolean
            Dim bIsWorking As Boolean
            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            jai = CInt(s)
            n = n + s.Length + 1
            Try
                ' ReDim Preserve gives IsActive jai + 1 slots and keeps any existing values. A
                ' stored -1 leaves the array untouched.
                If (jai >= 0) Then
                    ReDim Preserve IsActive(jai)
                End If
            Catch ex As Exception
                n = -1
            End Try

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            DENS = CDbl(s)
            n = n + s.Length + 1

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            H = CDbl(s)
            n = n + s.Length + 1

            If MyVER <= 12.78 Then


                pos = e.IndexOf(DIVS, n)
                s = e.Substring(n, pos - n)
                bIsOnlyTemperature = CBool(s)
                n = n + s.Length + 1

                pos = e.IndexOf(DIVS, n)
                s = e.Substring(n, pos - n)
                bIsWorplantotemp = CBool(s)
                n = n + s.Length + 1

                pos = e.IndexOf(DIVS, n)
                s = e.Substring(n, pos - n)
                bIsWorking = CBool(s)
                n = n + s.Length + 1

                ' If more than one flag is True, the last matching If wins, so bIsWorplantotemp
                ' overrides the others. If all three are False, IsLocationType keeps its previous
                ' value.
                If bIsOnlyTemperature Then IsLocationType = 2 'solo temperatura
                If bIsWorking Then IsLocationType = 0 'carico che "lavora"
                If bIsWorplantotemp Then IsLocationType = 1 'carico planta totale e temperatura

            Else
                ' The value returned here becomes the next field. The reads that follow rely on n
                ' having moved past this field.
                IsLocationType = CInt(GetTextToCharNew(e, n, DIVS))
                LoadBearingType = CInt(GetTextToCharNew(e, n, DIVS))
            End If

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            Load_I = CInt(s)
            n = n + s.Length + 1

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            Load_J = CInt(s)
            n = n + s.Length + 1

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            Load_K = CInt(s)
            n = n + s.Length + 1

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            Load_Index = CInt(s)
            n = n + s.Length + 1

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            LoadsType = CInt(s)
            n = n + s.Length + 1

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            PERcentOpen = CDbl(s)
            n = n + s.Length + 1

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            T = CDbl(s)
            n = n + s.Length + 1

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            Type = CInt(s)
            n = n + s.Length + 1

            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            USE_MAT = CBool(s)
            n = n + s.Length + 1


            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            W = CDbl(s)
            n = n + s.Length + 1


            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            xb1 = CDbl(s)
            n = n + s.Length + 1


            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            xb2 = CDbl(s)
            n = n + s.Length + 1


            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            yb1 = CDbl(s)
            n = n + s.Length + 1


            pos = e.IndexOf(DIVS, n)
            s = e.Substring(n, pos - n)
            yb2 = CDbl(s)
            n = n + s.Length + 1


            ' Fields ending in vbNewLine advance n by 2, because the terminator is a carriage
            ' return plus a line feed.
            pos = e.IndexOf(vbNewLine, n)
            s = e.Substring(n, pos - n)
            zb = CDbl(s)
            n = n + s.Length + 2


            pos = e.IndexOf(vbNewLine, n)
            s = e.Substring(n, pos - n)
            Dim argb As Integer = CInt(s)
            ' ToArgb can be negative when written. FromArgb takes the same signed integer back, so
            ' the color round-trips exactly.
            MyColor = Color.FromArgb(argb)
            n = n + s.Length + 2


            ' The material parser continues from n and leaves it at the first IsActive line.
            String_ToMaterial(MAT, e, n, DIVS, MyVER)

            If (jai >= 0) Then
                ' Reads one line per entry, jai + 1 lines in total, because jai is an inclusive
                ' upper bound.
                For I = 0 To jai
                    pos = e.IndexOf(vbNewLine, n)
                    s = e.Substring(n, pos - n)
                    IsActive(I) = CBool(s)
                    n = n + s.Length + 2
                Next I
            End If


            ' Older records have no critical-strain line. They get 0.003 and -1, which
            ' Set_eCritical treats as "no profile".
            If MyVER >= 12.81 Then
                eCrit = CDbl(GetTextToCharNew(e, n, DIVS))
                MatCritIndex = CInt(GetTextToCharNew(e, n, vbNewLine))

            Else
                eCrit = 0.003
                MatCritIndex = -1
            End If
        End Sub
        ''' <summary>
        ''' Rescales values in place: lengths by U.L, W by U.F, and density by force over length
        ''' cubed. For example, with U.L = 1000 and U.F = 1, H = 3 becomes 3000 and DENS = 25
        ''' becomes 2.5E-8. Rounding covers only W and the lengths listed below. H and DENS are
        ''' never rounded, and PERcentOpen is not scaled.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoROund As Boolean)
            DENS *= (U.F / (U.L ^ 3))
            H *= U.L
            Call ModifyUnits_STRMaterial(MAT, U, DoROund)
            W *= U.F
            xb1 *= U.L
            xb2 *= U.L
            yb1 *= U.L
            yb2 *= U.L
            zb *= U.L
            T *= U.L

            If DoROund Then
                W = Math.Round(W, U.rF)
                xb1 = Math.Round(xb1, U.rL)
                xb2 = Math.Round(xb2, U.rL)
                yb1 = Math.Round(yb1, U.rL)
                yb2 = Math.Round(yb2, U.rL)
                zb = Math.Round(zb, U.rL)
                T = Math.Round(T, U.rL)
            End If

        End Sub
        ''' <summary>
        ''' Returns the plan distance between the two base points, ignoring zb and H. For example,
        ''' (0,0) to (3,4) gives 5.
        ''' </summary>
        Public Function GetLength() As Double
            GetLength = Math.Sqrt((xb1 - xb2) ^ 2 + (yb1 - yb2) ^ 2)
        End Function
        ''' <summary>
        ''' Resets eCrit to 0.003 on every call. A non-negative index is clamped to the last profile
        ''' and stored back, so index 5 with three profiles becomes 2. eCrit then takes that
        ''' profile's minimum value.
        ''' </summary>
        Sub Set_eCritical(ByRef C As List(Of CriticalCrackingStrainProfile))


            eCrit = 0.003
            If Me.MatCritIndex >= 0 Then
                MatCritIndex = Math.Min(Me.MatCritIndex, C.Count - 1)
                eCrit = C(Me.MatCritIndex).ReturnMinEcrit
            End If

        End Sub
        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and one child per field. The
        ''' material goes under a "mat" child, and IsActive goes under "IsActive" with "array"
        ''' items. The child order differs from the text record, which is harmless because ReadToXML
        ''' matches by name.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("H", CStr(H))
            wn.WriteElementString("T", CStr(T))
            wn.WriteElementString("Type", CStr(Type))
            wn.WriteElementString("xb1", CStr(xb1))
            wn.WriteElementString("yb1", CStr(yb1))
            wn.WriteElementString("xb2", CStr(xb2))
            wn.WriteElementString("yb2", CStr(yb2))
            wn.WriteElementString("zb", CStr(zb))
            wn.WriteElementString("W", CStr(W))

            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")

            wn.WriteElementString("DENS", CStr(DENS))
            wn.WriteElementString("MyColor", CStr(MyColor.ToArgb))
            wn.WriteElementString("PERcentOpen", CStr(PERcentOpen))
            wn.WriteElementString("USE_MAT", CStr(USE_MAT))
            WriteStructuralMaterialToXML(MAT, wn, "mat", "mat")

            wn.WriteElementString("LoadsType", CStr(LoadsType))
            wn.WriteElementString("Load_I", CStr(Load_I))
            wn.WriteElementString("Load_J", CStr(Load_J))
            wn.WriteElementString("Load_K", CStr(Load_K))
            wn.WriteElementString("Load_Index", CStr(Load_Index))
            wn.WriteElementString("IsLocationType", CStr(IsLocationType))
            wn.WriteElementString("LoadBearingType", CStr(LoadBearingType))
            wn.WriteElementString("eCrit", CStr(eCrit))
            wn.WriteElementString("MatCritIndex", CStr(MatCritIndex))

            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child nodes of an element written by WriteToXML. Unknown names are ignored,
        ''' and any missing element leaves its field with the value it already had.
        ''' </summary>
        Public Sub ReadToXML(ByRef wn As Xml.XmlNodeList)


            For Each n As Xml.XmlNode In wn


                Select Case n.LocalName
                    Case "H" : H = CDbl(n.InnerText)
                    Case "T" : T = CDbl(n.InnerText)
                    Case "Type" : Type = CInt(n.InnerText)
                    Case "xb1" : xb1 = CDbl(n.InnerText)
                    Case "yb1" : yb1 = CDbl(n.InnerText)
                    Case "xb2" : xb2 = CDbl(n.InnerText)
                    Case "yb2" : yb2 = CDbl(n.InnerText)
                    Case "zb" : zb = CDbl(n.InnerText)
                    Case "W" : W = CDbl(n.InnerText)
                    Case "IsActive" : ReadBooleanArrayFromXML(n, IsActive)
                    Case "DENS" : DENS = CDbl(n.InnerText)
                    Case "MyColor" : MyColor = Color.FromArgb(CInt(n.InnerText))
                    Case "PERcentOpen" : PERcentOpen = CDbl(n.InnerText)
                    Case "USE_MAT" : USE_MAT = CBool(n.InnerText)
                    Case "mat" : ReadStructuralMaterialXML(MAT, n)
                    Case "LoadsType" : LoadsType = CInt(n.InnerText)
                    Case "Load_I" : Load_I = CInt(n.InnerText)
                    Case "Load_J" : Load_J = CInt(n.InnerText)
                    Case "Load_K" : Load_K = CInt(n.InnerText)
                    Case "Load_Index" : Load_Index = CInt(n.InnerText)
                    Case "IsLocationType" : IsLocationType = CInt(n.InnerText)
                    Case "LoadBearingType" : LoadBearingType = CInt(n.InnerText)
                    Case "eCrit" : eCrit = CDbl(n.InnerText)
                    Case "MatCritIndex" : MatCritIndex = CInt(n.InnerText)
                End Select

            Next
        End Sub

    End Class

    ''' <summary>
    ''' A plain value type with no behaviour of its own. Nothing in this file reads or writes it.
    ''' </summary>
    Public Structure Section
        Dim A As Double
        Dim bx As Double
        Dim by As Double
        Dim r As Double
        Dim IsCircular As Boolean

    End Structure

End Module
