' Holds prescribed displacements, rotations and forces applied at points along a wall, each with
' one on/off flag per stage. Shared list routines create and remove loads, and keep every load's
' stage array in step when stages are added, inserted or deleted. Instance methods draw a load on
' a Graphics surface, hit-test a point, move it, convert its units and copy it. Loads are saved
' either as delimited text, read back with a moving cursor, or as XML elements, where a list is
' written under one parent element and read back by element name.
Option Strict Off
Option Explicit On
Imports HelixPile.MOD_NewDrawingFunctions
Imports System.Math
Imports System.Xml
Module MOD_PrescribedConditions
    '-------PRESCRIBED DISPLACEMENTS AND VELOCITIES CONDITIONS

    Public Class PrescribedLoad
        ''' <summary>
        ''' One flag per stage, indexed by stage number. The stage routines below size every load's
        ''' array from the first load's upper bound, so all loads in a list are expected to share
        ''' one length.
        ''' </summary>
        Public IsActive() As Boolean '0 NOT ACTIVE, 1 ACTIVE
        Public WallIndex As Integer 'WALL RESPECT TO WHICH IT IS MEASURED
        Public X As Double 'PRESCRIBED LOAD COORDINATES
        Public Z As Double

        ''' <summary>
        ''' Scaled by the displacement factor when iDIR is 1 and by the force factor when iDIR is 3;
        ''' a rotation (iDIR 2) is drawn in degrees and never converted.
        ''' </summary>
        Public VAL As Double 'PRESCRIBED LOAD VALUE (DX OR Fxy or Moment)
        Public iDIR As Integer '1:DX Horizontal Displacement , 2: Rotation Theta
        '3:CONCENTRATED FORCE, 4:DISTRIBUTED FORCE
        'if direction 3 or 4--> Force vector value
        Public Type As Integer '0 MOVEMENT RELATIVE TO WALL, 1: ABSOLUTE
        Public DetectPath As DetectionPath

        ''' <summary>
        ''' Builds a load and appends it; its flags are off for stages below MyN and on from MyN
        ''' through nST. For MyN = 2 and nST = 4 the array is False, False, True, True, True; if MyN
        ''' exceeds nST every flag stays False.
        ''' </summary>
        Public Shared Sub Add_PrescribedLoad(ByRef P As List(Of PrescribedLoad), ByVal VAL As Double, _
                                  ByRef X1 As Double, ByVal TYPE As Integer, _
                                  ByVal Z As Double, ByVal Windex As Integer, _
                                  ByVal iDIR As Integer, ByVal MyN As Integer, ByVal nST As Integer)
            Dim nPL As Integer = P.Count()
            Dim i As Integer, nP As PrescribedLoad
            nP = New MOD_PrescribedConditions.PrescribedLoad
            nP.iDIR = iDIR
            nP.X = X1
            nP.WallIndex = Windex
            nP.Type = TYPE
            nP.Z = Z

            ' On a fresh object this simply allocates nST + 1 slots, one per stage from 0 to nST.
            ReDim Preserve nP.IsActive(nST)
            For i = 0 To nST Step +1
                nP.IsActive(i) = False
            Next i
            For i = MyN To nST Step +1
                nP.IsActive(i) = True
            Next i

            nP.VAL = VAL
            P.Add(nP)

        End Sub
        Public Sub Draw_PrescribedLoad(ByRef g As Graphics, ByRef MyN As Integer, ByRef SCLX As Double, _
                                       ByRef SCLY As Double, ByRef Xo As Double, ByRef Zo As Double, _
                                       ByRef MyI As ProjectInformation, ByRef SCLP As Double, ByRef MyF As Font)

            Dim X2 As Double, X1 As Double, Y2 As Double, Y1 As Double, TXT As String
            Dim ARC As Single, aRES As Single, BCOL As Color = Color.Red
            Dim PEN1 As New Pen(Color.Red)
            Dim PEN As DataSeriesSettings
            Dim B1 As New SolidBrush(Color.White)
            PEN.AutoLine = False : PEN.MarkStyle = 1
            PEN.MyPen = New Pen(Color.DarkGray) : PEN.MyPen.Width = 2
            PEN.UseBackColor = True : PEN.BackColor = Color.White
            PEN.ForeColor = Color.DarkGray
            ' World to screen: X is measured from the project's left edge, Z downward from its
            ' top, so a higher Z sits higher on screen. With Xo = 50, SCLX = 10, X = 3 and Left =
            ' 1 the point lands at 70.
            X1 = Xo + SCLX * (X - MyI.Left)
            Y1 = Zo + (MyI.Top - Z) * SCLY


            If iDIR = 1 Then 'Horizontal load
                Y2 = Y1
                ' Arrow length is proportional to the value, so a negative displacement points
                ' left; SCLP sets pixels per unit of VAL.
                X2 = X1 + 2 * SCLP * VAL
                TXT = Math.Round(VAL, 2) & " " & MyI.UnitD
                ' In an inactive stage the load is drawn grey with a blank label, so its marker
                ' stays visible without a value.
                If IsActive(MyN) = False Then
                    BCOL = Color.DarkGray
                    TXT = " "
                Else
                    PEN.MyPen.Color = Color.Red
                    Select Case Me.Type
                        Case 0
                            TXT = TXT & " rel"
                        Case 1
                            TXT = TXT & " abs"
                    End Select
                End If
                ' A 6-pixel white circle centred on the load point marks its position.
                ARC = X1 - 3 : aRES = Y1 - 3
                g.FillEllipse(B1, ARC, aRES, 6, 6)
                g.DrawEllipse(PEN.MyPen, ARC, aRES, 6, 6)
                ' Errors raised while drawing the arrow are swallowed so the rest of the picture
                ' still renders.
                Try
                    Draw_Arrow_FromToGR(g, 0, 0, X1, Y1, X2, Y2, TXT, True, BCOL, MyF)
                    ' A zero value gives a zero-length arrow, so the label is drawn beside the
                    ' marker instead.
                    If Me.VAL = 0 And IsActive(MyN) = True Then
                        ARC = ARC + 10 : aRES = aRES - 2
                        g.DrawString(TXT, MyF, Brushes.Red, ARC, aRES)
                    End If
                Catch ex As Exception
                    TXT = TXT
                End Try
            ElseIf iDIR = 2 Then
                TXT = Math.Round(VAL, 2) & " deg."
                If IsActive(MyN) = False Then
                    BCOL = Color.LightGray
                    PEN1.Color = Color.LightGray
                    TXT = " "
                Else
                    PEN.MyPen.Color = Color.Red
                    PEN.ForeColor = Color.Red
                    Select Case Me.Type
                        Case 0
                            TXT = TXT & " rel"
                        Case 1
                            TXT = TXT & " abs"
                    End Select
                    BCOL = Color.Red
                    PEN1.Color = Color.Red
                    PEN1.Width = 1
                End If
                Dim XXX As Integer, YYY As Integer
                XXX = X1 : YYY = Y1
                ARC = X1 - 3 : aRES = Y1 - 3
                g.FillEllipse(B1, ARC, aRES, 6, 6)
                g.DrawEllipse(PEN.MyPen, ARC, aRES, 6, 6)

                ' The 20-pixel horizontal line is the zero-angle reference from which the leader
                ' angle is drawn.
                g.DrawLine(PEN1, XXX, YYY, XXX + 20, YYY)

                Dim ANGR As Double
                ' Degrees to radians, negated because screen Y grows downward. A value of 90 gives
                ' about -1.5708.
                ANGR = -VAL * PI / 180
                ' An exact zero is nudged to -0.01 rad so the leader still has a visible sweep.
                If ANGR = 0 Then ANGR = -0.01
                Call DrawLeaderAngle(g, X1, Y1, 0, ANGR, 2, 10, 20, TXT, BCOL)


            ElseIf iDIR = 3 Then
                ' Rounded to three decimals here, against two for the other kinds; the label uses
                ' the mass and length unit names.
                TXT = Math.Round(VAL, 3) & " " & MyI.UnitM & "/" & MyI.UnitL
                If IsActive(MyN) = False Then
                    BCOL = Color.LightGray
                    PEN1.Color = Color.LightGray
                    TXT = " "
                Else
                    BCOL = Color.Red
                    PEN1.Color = Color.Red
                    PEN.ForeColor = Color.Red

                End If
                Dim XXX As Integer, YYY As Integer
                XXX = X1 : YYY = Y1

                ARC = X1 - 3 : aRES = Y1 - 3
                g.FillEllipse(B1, ARC, aRES, 6, 6)
                g.DrawEllipse(PEN1, ARC, aRES, 6, 6)
                g.DrawLine(PEN1, XXX, YYY, XXX + 20, YYY)

                Dim ANGR As Double
                ' Unlike the rotation case, a zero value is passed to the leader unchanged.
                ANGR = -VAL * PI / 180

                Call DrawLeaderAngle(g, X1, Y1, 0, ANGR, 2, 10, 20, TXT, BCOL)

            End If
            ' PEN.MyPen was created above, so it is released together with the local pen and
            ' brush.
            PEN1.Dispose() : B1.Dispose() : PEN.MyPen.Dispose()

        End Sub


        ''' <summary>
        ''' An out-of-range index is caught by the empty Catch, leaving the list unchanged.
        ''' </summary>
        Public Shared Sub Delete_PrescribedLoad(ByRef P As List(Of PrescribedLoad), ByRef nDEL As Integer)
            Try
                P.RemoveAt(nDEL)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Copies this load's values and stage flags into an existing object, resizing its array to
        ''' match; P2 keeps its own DetectPath.
        ''' </summary>
        Public Sub Copy_Prescribed(ByRef P2 As PrescribedLoad)

            Dim i As Integer, MyUB As Integer
            MyUB = Me.IsActive.GetUpperBound(0)
            ReDim Preserve P2.IsActive(MyUB)
            P2.iDIR = iDIR
            P2.Type = Type
            P2.WallIndex = WallIndex
            P2.X = X
            P2.Z = Z
            P2.VAL = VAL
            For i = 0 To MyUB Step +1
                P2.IsActive(i) = IsActive(i)
            Next i
        End Sub
        ''' <summary>
        ''' Shifts the point only; VAL and the stage flags are untouched.
        ''' </summary>
        Public Sub Move_Prescribed(ByRef DX As Double, ByRef DZ As Double)
            X = X + DX : Z = Z + DZ
        End Sub

        ''' <summary>
        ''' X and Z scale by the length factor, VAL by the factor matching its kind. Rounding, when
        ''' requested, happens after scaling and uses the digit count for each quantity.
        ''' </summary>
        Public Sub ModifyUnits_Prescribed(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            X *= U.L : Z *= U.L
            Select Case Me.iDIR
                Case 1
                    VAL *= U.Dx
                Case 3
                    VAL *= U.F
            End Select

            If DoRound Then
                Me.X = Math.Round(X, U.rL) : Me.Z = Math.Round(Z, U.rL)
                Select Case Me.iDIR
                    Case 1
                        Me.VAL = Math.Round(VAL, U.rDx)
                    Case 3
                        Me.VAL = Math.Round(VAL, U.rM)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Appends one stage to every load, copying the last stage's flag so the new stage inherits
        ''' the final state. A length of 3 becomes 4, with element 3 equal to element 2. An empty
        ''' list returns at once, and errors are swallowed.
        ''' </summary>
        Public Shared Sub AddStage_PrescribedLoads(ByRef P As List(Of PrescribedLoad))

            Dim i As Integer, MyUB As Integer, VarUB As Integer
            Dim j As Integer
            MyUB = P.Count() - 1
            If MyUB < 0 Then Exit Sub
            Try
                If MyUB >= 0 Then
                    VarUB = P(0).IsActive.GetUpperBound(0)
                    VarUB = VarUB + 1
                    For i = 0 To MyUB Step +1
                        ReDim Preserve P(i).IsActive(VarUB)
                        P(i).IsActive(VarUB) = P(i).IsActive(VarUB - 1)
                    Next i
                End If
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Removes stage MyN by shifting later flags one place left and trimming the last slot.
        ''' From a, b, c, d with MyN = 1 the result is a, c, d.
        ''' </summary>
        Public Shared Sub DeleteStage_PrescribedLoads(ByRef P As List(Of PrescribedLoad), ByVal MyN As Integer)

            Dim i As Integer, MyUB As Integer, VarUB As Integer, j As Integer
            Try
                MyUB = P.Count() - 1
                If MyUB >= 0 Then
                    VarUB = P(0).IsActive.GetUpperBound(0)
                    For i = 0 To MyUB Step +1
                        For j = MyN To VarUB - 1 Step +1
                            P(i).IsActive(j) = P(i).IsActive(j + 1)
                        Next j
                        ReDim Preserve P(i).IsActive(VarUB - 1)
                    Next i
                End If
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Opens a new stage right after MyN. AddStage grows each array by one, then flags from MyN
        ''' + 1 onward shift right, so the new stage copies stage MyN. From a, b, c with MyN = 1,
        ''' the array a, b, c, c becomes a, b, b, c.
        ''' </summary>
        Public Shared Sub InsertStage_PrescribedLoads(ByRef P As List(Of PrescribedLoad), ByVal MyN As Integer)
            Dim i As Integer, MyUB As Integer, VarUB As Integer, j As Integer
            Try
                MyUB = P.Count() - 1
                If MyUB >= 0 Then
                    AddStage_PrescribedLoads(P)
                    ' MyUB was taken before AddStage, which only lengthens arrays, so it still
                    ' counts the loads.
                    VarUB = P(0).IsActive.GetUpperBound(0)
                    For i = 0 To MyUB Step +1
                        For j = VarUB To MyN + 1 Step -1
                            P(i).IsActive(j) = P(i).IsActive(j - 1)
                        Next j
                    Next i
                End If
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' A point counts as on the load when both coordinates lie within a square of half-width
        ''' ETOLL around it: 0.5 for unit system 2, otherwise 1. With X stored as 5 and ETOLL 1, X =
        ''' 5.8 passes and X = 6.2 fails.
        ''' </summary>
        Public Function Detect_Prescribed(ByRef X As Double, ByRef Y As Double, ByRef MyInfo As ProjectInformation) As Boolean
            Dim x1 As Double
            Dim y1 As Double, ETOLL As Double
            ETOLL = 1 'cm
            If MyInfo.UnitSystem = 2 Then ETOLL = 0.5 'inches
            Detect_Prescribed = False
            ' The load position is compared as stored. x1 holds Z and y1 holds X.
            x1 = Z : y1 = Me.X
            If X <= y1 + ETOLL And X >= y1 - ETOLL Then
                If Y >= x1 - ETOLL And Y <= x1 + ETOLL Then
                    Detect_Prescribed = True
                End If
            End If
        End Function


        ''' <summary>
        ''' Appends two lines: a header of WallIndex, X, Z, iDIR, VAL, Type and the flag array's
        ''' upper bound, then every stage flag separated by DIVC. StringToPrescribedLoad reads this
        ''' layout back in the same order.
        ''' </summary>
        Public Sub PrescribedLoadToString(ByRef OUT As String, ByVal DIVC As String)
            Dim i As Integer, MyUB As Integer
            MyUB = Me.IsActive.GetUpperBound(0)
            OUT = OUT & Me.WallIndex & DIVC & Me.X & DIVC & Me.Z & DIVC & Me.iDIR & DIVC & _
                Me.VAL & DIVC & Me.Type & DIVC & MyUB & vbCrLf
            For i = 0 To MyUB Step +1
                OUT = OUT & Me.IsActive(i)
                If i < MyUB Then OUT = OUT & DIVC Else OUT = OUT & vbCrLf
            Next i

        End Sub
        ''' <summary>
        ''' Parses one record in the layout written by PrescribedLoadToString, starting at index n.
        ''' It leaves n at the start of the following record, so callers can read records back to
        ''' back. Each field ends at the next DIVS, or at vbCrLf for the last field of a line.
        ''' </summary>
        Public Sub StringToPrescribedLoad(ByRef OUT As String, ByRef n As Integer, ByRef DIVS As String)
            Dim i As Integer, MyUB As Integer, nn As Integer
            Dim BUFF As String
            nn = OUT.IndexOf(DIVS, n)
            BUFF = OUT.Substring(n, nn - n)
            Me.WallIndex = CInt(BUFF)
            ' Advancing by one past each field assumes a single-character separator; line ends
            ' advance by two for vbCrLf.
            n = n + BUFF.Length + 1

            nn = OUT.IndexOf(DIVS, n)
            BUFF = OUT.Substring(n, nn - n)
            Me.X = CDbl(BUFF)
            n = n + BUFF.Length + 1

            nn = OUT.IndexOf(DIVS, n)
            BUFF = OUT.Substring(n, nn - n)
            Me.Z = CDbl(BUFF)
            n = n + BUFF.Length + 1

            nn = OUT.IndexOf(DIVS, n)
            BUFF = OUT.Substring(n, nn - n)
            Me.iDIR = CInt(BUFF)
            n = n + BUFF.Length + 1

            nn = OUT.IndexOf(DIVS, n)
            BUFF = OUT.Substring(n, nn - n)
            Me.VAL = CDbl(BUFF)
            n = n + BUFF.Length + 1

            nn = OUT.IndexOf(DIVS, n)
            BUFF = OUT.Substring(n, nn - n)
            Me.Type = CInt(BUFF)
            n = n + BUFF.Length + 1

            nn = OUT.IndexOf(vbCrLf, n)
            BUFF = OUT.Substring(n, nn - n)
            ' The stored upper bound sets the flag count, so the array is sized before any flag is
            ' read.
            MyUB = CInt(BUFF)
            n = n + BUFF.Length + 2

            ReDim Preserve Me.IsActive(MyUB)
            For i = 0 To MyUB Step +1
                ' Every flag but the last ends at DIVS; the last one ends the line.
                If i < MyUB Then
                    nn = OUT.IndexOf(DIVS, n)
                    BUFF = OUT.Substring(n, nn - n)
                    Me.IsActive(i) = CBool(BUFF)
                    n = n + BUFF.Length + 1
                ElseIf i = MyUB Then
                    nn = OUT.IndexOf(vbCrLf, n)
                    BUFF = OUT.Substring(n, nn - n)
                    Me.IsActive(i) = CBool(BUFF)
                    n = n + BUFF.Length + 2
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Writes one PrescribedLoad element with an ID attribute, the flag array through the
        ''' shared XML helper, then each value as element text; DetectPath is not written.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            '<PrescribedLoad ID="..">

            w.WriteStartElement("PrescribedLoad")
            w.WriteAttributeString("ID", ID)
            Call MOD_XML.WriteBooleanArrayToXM(w, "IsActive", IsActive, "ALL")
            '<WallIndex>
            w.WriteElementString("WallIndex", CStr(WallIndex))
            '</WallIndex>

            '<X></X>
            w.WriteElementString("X", CStr(X))
            '</X>

            '<Z></Z>
            w.WriteElementString("Z", CStr(Z))
            '</Z>

            '<VAL></VAL>
            w.WriteElementString("VAL", CStr(VAL))
            '</VAL>

            '<iDIR></iDIR>
            w.WriteElementString("iDIR", CStr(iDIR))
            '</iDIR>

            '<Type></Type>
            w.WriteElementString("Type", CStr(Type))
            '</Type>


            '---------
            w.WriteEndElement()
            '</PrescribedLoad>
        End Sub

        ''' <summary>
        ''' Wraps every load of L under one element named GENNAME. Each child gets its list position
        ''' as ID, converted to text, so IDs run 0, 1, 2 in list order.
        ''' </summary>
        Public Shared Sub WriteToXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of PrescribedLoad), _
                                         ByRef GENNAME As String, ByRef ID As String)
            'WRITE ALL PRESCRIBED LOADS THAT ARE IN THE LIST L(:)

            '<PrescribedLoad ID="..">
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim MyLID As Integer = -1

            For Each MyLL As PrescribedLoad In L
                MyLID += 1
                MyLL.WriteToXML(w, MyLID)
            Next
            '---------
            w.WriteEndElement()
            '</PrescribedLoad>
        End Sub


        ''' <summary>
        ''' Replaces the list contents: L is cleared first, then one load is built for each
        ''' PrescribedLoad child, and other children are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of PrescribedLoad))
            Dim CHILD As XmlNode
            L.Clear()
            For Each CHILD In wn
                Select Case CHILD.LocalName
                    Case "PrescribedLoad"
                        Dim PL As New PrescribedLoad
                        Call PL.ReadXML(CHILD.ChildNodes)
                        L.Add(PL)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Fields are matched by element name, so their order does not matter and unknown elements
        ''' are ignored. Any field that is absent keeps its current value.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            Dim CHILD As XmlNode
            For Each CHILD In wn
                Select Case CHILD.LocalName
                    Case "IsActive" : Call MOD_XML.ReadBooleanArrayFromXML(CHILD, Me.IsActive)
                    Case "WallIndex" : Me.WallIndex = CInt(CHILD.InnerText)
                    Case "X" : Me.X = CDbl(CHILD.InnerText)
                    Case "Z" : Me.Z = CDbl(CHILD.InnerText)
                    Case "VAL" : Me.VAL = CDbl(CHILD.InnerText)
                    Case "iDIR" : Me.iDIR = CInt(CHILD.InnerText)
                    Case "Type" : Me.Type = CInt(CHILD.InnerText)

                End Select
            Next

        End Sub
    End Class


End Module
