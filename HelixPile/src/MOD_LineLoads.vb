' Defines a line load whose per-stage state is kept in four parallel arrays (IsActive, Z, Px and
' Pz), indexed by stage, next to scalar placement flags and coordinates. AddStage, Delete_Stage,
' CopyStage and RedimStages resize or edit all four arrays together, and the shared helpers apply
' a stage edit to every load in a list. A load is saved either as delimited text or as XML. For
' text, LineLoadToString writes and StringToLineLoad reads the fields, and both must use the same
' order and the same version gates. For XML, WriteToXML and ReadXML handle one load and the list
' wrappers handle many.
Imports System.Xml
Module MOD_LineLoads
    Public Class LineLoad
        Public name As String ' NAME OF THE LINE LOAD
        Public IsActive() As Boolean ' UPPER IS WHETHER IT IS APPLIED OR NOT (VISUALIZE IT AND APPLY IT AT A STAGE (DEFAULT ALL))
        Public IsOnWall As Boolean ' THIS gets applied always on the current wall (IT IS EQUIVALENT TO A SOIL GLUED TO THE WALL, BUT A LOW STRENGTH SOIL, SOIL ELASTIC MODULUS, KOWTA, ETC...)
        Public IsSurface As Boolean ' THIS gets applied as a surface line load ( TO THE BOTH BACKFILLS)
        Public IsElastic As Boolean ' THIS gets assigned an elasticity modulus type of CP
        Public KeepBehindWall As Boolean ' THIS IS PURELY AN SURFACE LOAD AND gets applied only behind the wall
        Public Xkeepback As Double ' using with surface load and keep behind wall
        Public X As Double ' X CENTER COORDINATE for exact line load
        Public Z() As Double ' Z INITIAL AND FINAL COORDINATES (USED WHEN MORE MODULI OR DSTRIBUTED LOAD)
        Public Px() As Double ' CORRESPONDING P VALUES (UPPER MAY BE AN EQUATION )
        Public Pz() As Double ' CORRESPONDING P VALUES (UPPER MAY BE AN EQUATION )
        Public WallIndex As Integer ' index of applied wall
        Public Type As Integer = 1 ' Type on distributed load 0-> theta 1-> uniform
        Public ElasticityEquation As Integer ' elasticity egn index
        ''' <summary>
        ''' DetectPath is not touched by Copy or by either serializer.
        ''' </summary>
        Public DetectPath As New MOD_NewDrawingFunctions.DetectionPath
        Public CutOffAboveElevation As Boolean
        ''' <summary>
        ''' Copies this load into L2 and creates L2 when it is Nothing. With CheckMinN, L2's arrays
        ''' are sized to the larger of the two stage counts, so stages L2 already had beyond this
        ''' load's last stage keep their old values. Otherwise the arrays are set to this load's
        ''' size. Example: this load has upper bound 2 and L2 has 4; with CheckMinN, L2 stays at 4
        ''' and only stages 0 to 2 are overwritten.
        ''' </summary>
        Public Sub Copy(ByRef L2 As LineLoad, CheckMinN As Boolean)
            Dim I As Integer, nST As Integer
            If L2 Is Nothing Then L2 = New LineLoad
            Dim Up As Integer = IsActive.GetUpperBound(0)
            If L2 Is Nothing Then L2 = New LineLoad

            nST = Up
            Try
                If CheckMinN Then
                    nST = Math.Max(Up, L2.IsActive.GetUpperBound(0))
                End If
            Catch ex As Exception
                ' Reached when L2.IsActive is Nothing, as for a freshly created L2, so the target
                ' simply takes this load's size.
                nST = Up
            End Try


            ' Any exception during the resize or the copy is swallowed, so a failure part way
            ' leaves L2 partly updated.
            Try
                ReDim Preserve L2.IsActive(nST)
                ReDim Preserve L2.Z(nST)
                ReDim Preserve L2.Px(nST)
                ReDim Preserve L2.Pz(nST)
                ReDim Preserve L2.Z(nST)
                L2.IsElastic = Me.IsElastic
                L2.IsOnWall = Me.IsOnWall
                L2.IsSurface = Me.IsSurface
                L2.KeepBehindWall = Me.KeepBehindWall
                L2.name = Me.name
                L2.WallIndex = Me.WallIndex
                L2.Xkeepback = Me.Xkeepback
                L2.X = Me.X
                L2.Type = Me.Type
                L2.ElasticityEquation = Me.ElasticityEquation
                L2.CutOffAboveElevation = Me.CutOffAboveElevation


                ' Only stages 0 to Up are copied, so the source's Z, Px and Pz need at least Up+1
                ' entries.
                For I = 0 To Up
                    L2.IsActive(I) = Me.IsActive(I)
                    L2.Z(I) = Me.Z(I)
                    L2.Px(I) = Me.Px(I)
                    L2.Pz(I) = Me.Pz(I)
                Next I

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Appends one record to Strout. The first line holds the flags, name, X and KeepBehindWall
        ''' separated by DIVS and ends with Xkeepback; version-gated lines follow. StringToLineLoad
        ''' reads the fields back in exactly this order, so any change here needs the matching
        ''' change there.
        ''' </summary>
        Public Sub LineLoadToString(ByRef Strout As String, ByRef DIVS As String, ByRef MyVER As Double)
            Dim I As Integer
            Strout = Strout + CStr(Me.IsSurface) + DIVS
            Strout = Strout + CStr(Me.IsOnWall) + DIVS
            Strout = Strout + CStr(Me.IsElastic) + DIVS
            ' An empty name is written as one space so the field between separators is never
            ' empty, and this also changes Me.name itself.
            If name = "" Then name = " " '0.047
            Strout = Strout + name + DIVS

            Strout = Strout + CStr(Me.X) + DIVS
            Strout = Strout + CStr(Me.KeepBehindWall) + DIVS
            Strout = Strout + CStr(Me.Xkeepback) + vbCrLf

            Dim up As Integer = IsActive.GetUpperBound(0)
            If MyVER >= 6.01 Then Strout = Strout + CStr(WallIndex) + vbCrLf ' 5.023

            Dim NLOADS As Integer
            ' The stage count comes from Z's upper bound, so IsActive, Px and Pz must be at least
            ' as long as Z. The number written is the upper index, not the count: three stages
            ' write 2.
            NLOADS = Z.GetUpperBound(0)
            Strout = Strout + CStr(NLOADS) + vbCrLf
            ' Each stage takes one line holding IsActive, Px and Pz separated by DIVS, then Z and
            ' a line break.
            For I = 0 To NLOADS
                Strout = Strout + CStr(Me.IsActive(I)) + DIVS
                Strout = Strout + CStr(Px(I)) + DIVS
                Strout = Strout + CStr(Pz(I)) + DIVS
                Strout = Strout + CStr(Z(I)) + vbCrLf
            Next I
            ' These trailing fields are appended only for formats at or above the given version,
            ' each on its own line and in this fixed order.
            If MyVER >= 8.08 Then Strout = Strout + CStr(Me.Type) + vbCrLf
            If MyVER >= 8.172 Then Strout = Strout + CStr(Me.CutOffAboveElevation) + vbCrLf
            If MyVER >= 12.22 Then Strout = Strout + CStr(Me.ElasticityEquation) + vbCrLf
        End Sub
        ''' <summary>
        ''' Parses one record written by LineLoadToString, starting at character nST of Strout, and
        ''' returns the position reached so the caller can continue from there. Each step advances
        ''' NewPos by the field text length plus 1 for DIVS or plus 2 for vbCrLf, which assumes DIVS
        ''' is a single character.
        ''' </summary>
        Public Function StringToLineLoad(ByRef Strout As String, ByVal nST As Integer, ByRef DIVS As String, ByVal MyVER As Double) As Integer
            Dim I As Integer
            Dim N As String
            Dim Up As Integer = Strout.Length - 1

            Dim NewPos As Integer = nST
            ' For typed fields the advance uses the parsed value turned back into text, so it
            ' stays in step only while that text has the same length as what was stored. Example:
            ' "False" is read, and "False".Length + 1 = 6.
            IsSurface = GetTextToChar(Strout, NewPos, Up, DIVS, True)
            N = IsSurface.ToString
            NewPos = NewPos + N.Length + 1

            IsOnWall = GetTextToChar(Strout, NewPos, Up, DIVS, True)
            N = IsOnWall.ToString
            NewPos = NewPos + N.Length + 1

            IsElastic = GetTextToChar(Strout, NewPos, Up, DIVS, True)
            N = IsElastic.ToString
            NewPos = NewPos + N.Length + 1

            If name = "" Then name = " " '0.047
            name = GetTextToChar(Strout, NewPos, Up, DIVS, True)
            N = name.ToString
            NewPos = NewPos + N.Length + 1

            X = GetTextToChar(Strout, NewPos, Up, DIVS, True)
            N = X.ToString
            NewPos = NewPos + N.Length + 1

            KeepBehindWall = GetTextToChar(Strout, NewPos, Up, DIVS, True)
            N = KeepBehindWall.ToString
            NewPos = NewPos + N.Length + 1
            ' Xkeepback ends the first line, so the advance is 2 for vbCrLf.
            Xkeepback = GetTextToChar(Strout, NewPos, Up, vbCrLf, True)
            N = Xkeepback.ToString
            NewPos = NewPos + N.Length + 2


            ' WallIndex has its own line only in formats from 6.01 on; older records leave
            ' WallIndex unchanged.
            If MyVER >= 6.01 Then WallIndex = GetTextToChar(Strout, NewPos, Up, vbCrLf, True) : N = WallIndex.ToString : NewPos = NewPos + N.Length + 2 ' 5.023

            ' This line holds the upper stage index. All four arrays are resized to it, which
            ' drops or adds stages as needed.
            N = GetTextToChar(Strout, NewPos, Up, vbCrLf, True)
            Dim NLOADS As Integer = CInt(N)
            NewPos = NewPos + N.Length + 2

            ReDim Preserve IsActive(NLOADS)
            ReDim Preserve Px(NLOADS)
            ReDim Preserve Pz(NLOADS)
            ReDim Preserve Z(NLOADS)

            ' Per-stage fields advance by the raw text length, unlike the typed fields above.
            For I = 0 To NLOADS
                N = GetTextToChar(Strout, NewPos, Up, DIVS, True)
                IsActive(I) = N
                NewPos = NewPos + N.Length + 1

                N = GetTextToChar(Strout, NewPos, Up, DIVS, True)
                Px(I) = CDbl(N)
                NewPos = NewPos + N.Length + 1

                N = GetTextToChar(Strout, NewPos, Up, DIVS, True)
                Pz(I) = CDbl(N)
                NewPos = NewPos + N.Length + 1

                N = GetTextToChar(Strout, NewPos, Up, vbCrLf, True)
                Z(I) = CDbl(N)
                NewPos = NewPos + N.Length + 2


            Next I
            ' Type starts at 1 (uniform), so records older than 8.08 load as uniform. From 8.08
            ' through 20.11 the stored field is a Boolean where True means Type 0; later formats
            ' store the integer. Example: version 9 with "True" gives 0, and version 21 with "0"
            ' gives 0.
            Me.Type = 1
            If MyVER >= 8.08 Then
                N = GetTextToChar(Strout, NewPos, Up, vbCrLf, True) : NewPos = NewPos + N.Length + 2
                If MyVER <= 20.11 Then ' old
                    If CBool(N) = True Then Me.Type = 0
                Else
                    Me.Type = CInt(N)
                End If
            End If

            ' Formats without this line set CutOffAboveElevation to False.
            If MyVER >= 8.172 Then N = GetTextToChar(Strout, NewPos, Up, vbCrLf, True) : Me.CutOffAboveElevation = CBool(N) : NewPos = NewPos + N.Length + 2 Else Me.CutOffAboveElevation = False
            ' ElasticityEquation is read with GetTextToCharNew and is 0 for formats before 12.22.
            If MyVER >= 12.22 Then Me.ElasticityEquation = GetTextToCharNew(Strout, NewPos, vbCrLf) Else ElasticityEquation = 0


            Return NewPos
        End Function
        ''' <summary>
        ''' Appends one stage at the end and copies the last stage's values into it. Example: upper
        ''' bound 2 becomes 3, and index 3 gets the values of index 2. IsActive must already hold an
        ''' entry, because its length sets the new size of all four arrays.
        ''' </summary>
        Public Sub AddStage()
            Dim nST As Integer, psT As Integer
            nST = IsActive.GetUpperBound(0) + 1
            ReDim Preserve IsActive(nST)
            ReDim Preserve Z(nST)
            ReDim Preserve Px(nST)
            ReDim Preserve Pz(nST)
            psT = nST - 1
            IsActive(nST) = IsActive(psT)
            Z(nST) = Z(psT)
            Px(nST) = Px(psT)
            Pz(nST) = Pz(psT)

        End Sub
        ''' <summary>
        ''' Removes stage MyN, where nST is the current last index: later entries shift down one
        ''' place and the arrays shrink by one. Example: with nST = 3 and MyN = 1, stage 2 moves to
        ''' 1 and stage 3 to 2, then the arrays are resized to upper bound 2. Deleting the last
        ''' stage only truncates. A lone stage (nST = 0) or an MyN beyond nST leaves the arrays
        ''' unchanged.
        ''' </summary>
        Public Sub Delete_Stage(ByVal MyN As Integer, ByVal nST As Integer)
            Dim I As Integer
            If MyN < nST Then
                For I = MyN To nST - 1

                    Dim IP1 As Integer = I + 1
                    Me.IsActive(I) = Me.IsActive(IP1)
                    Me.Px(I) = Me.Px(IP1)
                    Me.Pz(I) = Me.Pz(IP1)
                    Me.Z(I) = Me.Z(IP1)

                Next I
                I = nST - 1
                ReDim Preserve Me.IsActive(I)
                ReDim Preserve Me.Px(I)
                ReDim Preserve Me.Pz(I)
                ReDim Preserve Me.Z(I)

            ElseIf MyN = nST And nST > 0 Then
                I = nST - 1
                ReDim Preserve Me.IsActive(I)
                ReDim Preserve Me.Px(I)
                ReDim Preserve Me.Pz(I)
                ReDim Preserve Me.Z(I)
            End If
        End Sub
        ''' <summary>
        ''' Overwrites stage MyN2 with the values of stage MyN1. Nothing is resized, so both indexes
        ''' must already exist.
        ''' </summary>
        Public Sub CopyStage(ByVal MyN1 As Integer, ByVal MyN2 As Integer)
            Dim I As Integer = MyN1
            Dim nST As Integer = MyN2

            Me.IsActive(nST) = Me.IsActive(I)
            Me.Px(nST) = Me.Px(I)
            Me.Pz(nST) = Me.Pz(I)
            Me.Z(nST) = Me.Z(I)

        End Sub
        ''' <summary>
        ''' Calls Delete_Stage on each load with the same NST, so every load must share that last
        ''' index.
        ''' </summary>
        Public Shared Sub Delete_Stage_LineLoads(ByRef L As List(Of LineLoad), ByVal MyN As Integer, ByRef NST As Integer)
            For Each LL As MOD_LineLoads.LineLoad In L
                LL.Delete_Stage(MyN, NST)
            Next LL
        End Sub
        Public Shared Sub CopyStage_LineLoads(ByRef L As List(Of LineLoad), ByVal MyN1 As Integer, ByVal MyN2 As Integer)
            For Each Ld In L
                Ld.CopyStage(MyN1, MyN2)
            Next Ld
        End Sub
        ''' <summary>
        ''' Shifts X by DX and every stage's Z by DZ. The loop bound comes from Pz, so Z needs at
        ''' least as many entries.
        ''' </summary>
        Public Sub Move(ByVal DX As Double, ByVal DZ As Double)
            Dim I As Integer
            Dim NLoadsP As Integer = Pz.GetUpperBound(0)

            Me.X = Me.X + DX
            For I = 0 To NLoadsP
                Me.Z(I) = Me.Z(I) + DZ
            Next
        End Sub
        ''' <summary>
        ''' Writes one LineLoad element tagged with ID, and Booleans and numbers are turned into
        ''' text by implicit conversion. ReadXML finds the children by name, so their order here
        ''' does not matter.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("LineLoad") ' A. We Start Writing The first Element (LineLoad). Note that we pass by reference 

            w.WriteAttributeString("ID", ID) 'We write the common ID of the LineLoads

            w.WriteElementString("Name", Me.name)

            WriteBooleanArrayToXM(w, "IsActive", Me.IsActive, "All") 'We write the array of booleans

            w.WriteElementString("IsOnWall", Me.IsOnWall)
            w.WriteElementString("IsSurface", Me.IsSurface)
            w.WriteElementString("IsElastic", Me.IsElastic)

            w.WriteElementString("KeepBehindWall", Me.KeepBehindWall)
            w.WriteElementString("Xkeepback", Me.Xkeepback)

            w.WriteElementString("X", Me.X)

            WriteDoubleArrayToXM(w, "Z", Me.Z, "Z")
            WriteDoubleArrayToXM(w, "Px", Me.Px, "Px")
            WriteDoubleArrayToXM(w, "Pz", Me.Pz, "Pz")

            w.WriteElementString("WallIndex", Me.WallIndex)
            w.WriteElementString("Type", Me.Type)
            w.WriteElementString("ElasticityEquation", Me.ElasticityEquation)
            w.WriteElementString("CutOffAboveElevation", Me.CutOffAboveElevation)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Sets fields from the children of one LineLoad element by matching element names. Unknown
        ''' names are ignored and absent ones keep their current values, so a new instance keeps
        ''' Type 1 when Type is missing.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each n As XmlNode In wn
                Dim NodeName As String
                NodeName = n.LocalName
                Select Case NodeName
                    Case "Name" : Me.name = n.InnerText
                    Case "IsActive" : ReadBooleanArrayFromXML(n, Me.IsActive)
                    Case "IsOnWall" : Me.IsOnWall = CBool(n.InnerText)
                    Case "IsSurface" : Me.IsSurface = CBool(n.InnerText)
                    Case "IsElastic" : Me.IsElastic = CBool(n.InnerText)
                    Case "KeepBehindWall" : Me.KeepBehindWall = CBool(n.InnerText)
                    Case "Xkeepback" : Me.Xkeepback = CDbl(n.InnerText)

                    Case "X" : Me.X = CDbl(n.InnerText)
                    Case "Z" : ReadDoubleArrayFromXML(n, Me.Z)
                    Case "Px" : ReadDoubleArrayFromXML(n, Me.Px)
                    Case "Pz" : ReadDoubleArrayFromXML(n, Me.Pz)

                    Case "WallIndex" : WallIndex = CInt(n.InnerText)
                    Case "Type" : Me.Type = CInt(n.InnerText)
                    Case "ElasticityEquation" : Me.ElasticityEquation = CInt(n.InnerText)
                    Case "CutOffAboveElevation" : Me.CutOffAboveElevation = CBool(n.InnerText)
                End Select


            Next n
        End Sub
        ''' <summary>
        ''' Wraps every load in an element named GENNAME and gives them the IDs 0, 1, 2 and so on in
        ''' list order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef LL As List(Of LineLoad), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME) ' Name of the List As Element
            Dim ID As Integer = -1
            Dim IDs As String
            For Each Lo In LL  'WE WRITE ALL THE LINE LOADS
                ID += 1
                IDs = CStr(ID)
                Lo.WriteToXML(w, IDs)
                ID = CInt(IDs)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces LL's contents with one new LineLoad per LineLoad child, in document order. The
        ''' ID attribute is not read, so list position alone sets the order.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef LL As List(Of LineLoad))
            LL.Clear()
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "LineLoad" ' The list called Line Loads Contains many Objects of name Line loads
                        Dim sL As New LineLoad ' Create a New instance of a line load
                        sL.ReadXML(n.ChildNodes()) ' Read its properties from the Parent Node Line load
                        LL.Add(sL) ' Add the line load
                End Select
            Next n

        End Sub
        ''' <summary>
        ''' Resizes all four stage arrays to upper bound MyN while keeping existing entries; added
        ''' stages start as False and 0.
        ''' </summary>
        Public Sub RedimStages(ByRef MyN As Integer)
            ReDim Preserve IsActive(MyN)
            ReDim Preserve Z(MyN)
            ReDim Preserve Px(MyN)
            ReDim Preserve Pz(MyN)

        End Sub
    End Class

End Module
