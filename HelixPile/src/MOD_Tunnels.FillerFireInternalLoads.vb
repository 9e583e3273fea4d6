' Extends the extraction perimeter with point sampling, per-stage activation records and a
' flattened copy of its nodes, then defines three stage-aware tunnel records: filler settings,
' fire options and an internal line load. Filler settings turn a position mode into elevations,
' and together with the internal load they persist to XML and rescale lengths for unit changes.
' Fire options are kept as a list keyed by stage number, so stage insertion and deletion renumber
' the entries instead of moving them. With Option Strict Off, the XML writers and readers rely on
' implicit conversion between strings and the Boolean, Integer and Double fields.
Option Strict Off
Option Explicit On
Imports System.Xml

Partial Module MOD_Tunnels

    Partial Public Class ExtractionPerimeter

        ''' <summary>
        ''' Keeps every iSTEP-th point of PER.PT, starting at index 0, and resizes x, y and z to the
        ''' number kept. For example, 10 points with iSTEP = 3 keep indices 0, 3, 6 and 9, giving
        ''' arrays with upper bound 3. The last point is kept only when Count - 1 is a multiple of
        ''' iSTEP. An empty PER.PT ends with ReDim to -1, which gives zero-length arrays. iSTEP is
        ''' expected to be at least 1.
        ''' </summary>
        Public Sub GeneratePointArrays(ByRef x() As Double, ByRef y() As Double, ByRef z() As Double, ByRef iSTEP As Integer)
            Dim MyN As Integer = PER.PT.Count - 1
            Dim XX As New List(Of Double)
            Dim YY As New List(Of Double)
            Dim ZZ As New List(Of Double)
            For i = 0 To MyN Step iSTEP
                XX.Add(PER.PT(i).X)
                YY.Add(PER.PT(i).Y)
                ZZ.Add(PER.PT(i).Z)
            Next
            ' The upper bound is recomputed from the sample count because the loop above may skip
            ' points.
            MyN = XX.Count - 1
            ReDim x(MyN), y(MyN), z(MyN)
            For i = 0 To MyN
                x(i) = XX(i)
                y(i) = YY(i)
                z(i) = ZZ(i)
            Next

        End Sub

        ''' <summary>
        ''' With no records yet, a single record for stage MyN with state 1 is added. Otherwise
        ''' nothing changes when stage MyN is already active for isCUT. When it is not active, the
        ''' latest record applicable up to MyN is either updated in place (if it belongs to MyN) or
        ''' cloned, retagged to MyN and inserted just after it. This keeps the other properties
        ''' inherited from the earlier stage and the list in stage order.
        ''' </summary>
        Public Sub ActivateForStage(ByRef MyN As Integer, ByRef isCUT As Boolean)
            If StageProperties.Count = 0 Then
                Dim ST As New ItemStageProperties
                ST.MyN = MyN
                ST.StageActiveState = 1
                StageProperties.Add(ST)
            Else
                If Not ReturnItemStageCondition(MyN).ReturnIsActiveState(isCUT) Then
                    Dim LastEnabledBeforeStage = ItemStageProperties.ReturnItemLastApplicableUpToStage(StageProperties, MyN)
                    If LastEnabledBeforeStage.MyN = MyN Then
                        LastEnabledBeforeStage.StageActiveState = 1
                    Else
                        Dim ST As New ItemStageProperties
                        ST = LastEnabledBeforeStage.Clone
                        ST.StageActiveState = 1
                        ST.MyN = MyN
                        Dim index = ItemStageProperties.ReturnItemIndexApplicableUpToStage(StageProperties, MyN)
                        StageProperties.Insert(index + 1, ST)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Mirror of ActivateForStage: it writes state 0 and only acts when stage MyN is currently
        ''' active for isCUT. A record for an earlier stage is never edited; a clone for MyN is
        ''' inserted after it instead.
        ''' </summary>
        Public Sub DeActivateForStage(ByRef MyN As Integer, ByRef isCUT As Boolean)
            If StageProperties.Count = 0 Then
                Dim ST As New ItemStageProperties
                ST.MyN = MyN
                ST.StageActiveState = 0
                StageProperties.Add(ST)
            Else
                If ReturnItemStageCondition(MyN).ReturnIsActiveState(isCUT) Then
                    Dim LastEnabledBeforeStage = ItemStageProperties.ReturnItemLastApplicableUpToStage(StageProperties, MyN)
                    If LastEnabledBeforeStage.MyN = MyN Then
                        LastEnabledBeforeStage.StageActiveState = 0
                    Else
                        Dim ST As New ItemStageProperties
                        ST = LastEnabledBeforeStage.Clone
                        ST.StageActiveState = 0
                        ST.MyN = MyN
                        Dim index = ItemStageProperties.ReturnItemIndexApplicableUpToStage(StageProperties, MyN)
                        StageProperties.Insert(index + 1, ST)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Projects the perimeter onto the X–Z plane. Y is zeroed on each cloned node, not on the
        ''' nodes held in PER.PT.
        ''' </summary>
        Public Function ReturnNode2D() As List(Of Node3D)
            Dim MyL As New List(Of Node3D)
            For Each NODE In PER.PT
                Dim N As Node3D = NODE.Clone
                N.Y = 0.0#
                MyL.Add(N)
            Next
            Return MyL
        End Function

    End Class
    ''' <summary>
    ''' Filler geometry, concrete material indices, base opening and rotation, with elevation
    ''' helpers, XML persistence and unit scaling.
    ''' </summary>
    Public Class TunnelFillerSettings
        Public IsTwoStage As Boolean
        ''' <summary>
        ''' The numeric values match the three constants below. GetZc and GetZc2 compare against the
        ''' literals 0, 1 and 2, not these constants.
        ''' </summary>
        Public PositionDefinition As Integer = 0     '0-> position definition basata sullo stroke esterno per il filler inferiore. 1-> position definition with filler 1 centered along the tunnel elevation. 2-> using given Z coordinate
        Public Const POS_FROM_INNER_LINING As Integer = 0
        Public Const POS_FROM_CENTER As Integer = 1
        Public Const POS_GIVEN_ELEVATION As Integer = 2
        Public HTOTAL As Double = 0.0#
        Public H2 As Double = 0.0#
        Public RTOP As Double = 0.0#
        Public Z As Double
        Public ConcMatIndex1 As Integer
        Public ConcMatIndex2 As Integer
        Public BaseOpeningType As Integer = 0        '0-> no opening. 1->single circular Formella
        Public Const BASE_OPEN_SINGLE As Integer = 1
        Public BaseOpenH As Double
        Public BaseOpenW As Double
        Public RotationDEG As Double = 0.0#

        ''' <summary>
        ''' Copies field by field. A new field must be added here, to WriteToXML and ReadXML, and to
        ''' ModifyUnits if it is a length.
        ''' </summary>
        Public Function Clone() As TunnelFillerSettings
            Dim C As New TunnelFillerSettings
            C.IsTwoStage = Me.IsTwoStage
            C.PositionDefinition = Me.PositionDefinition
            C.HTOTAL = Me.HTOTAL
            C.H2 = Me.H2
            C.RTOP = Me.RTOP
            C.Z = Me.Z
            C.ConcMatIndex1 = Me.ConcMatIndex1
            C.ConcMatIndex2 = Me.ConcMatIndex2
            C.BaseOpeningType = Me.BaseOpeningType
            C.BaseOpenH = Me.BaseOpenH
            C.BaseOpenW = Me.BaseOpenW
            C.RotationDEG = Me.RotationDEG
            Return C
        End Function
        Public Sub getCenterPoints(ByRef xcFiller As List(Of Double), ByRef ycFiller As List(Of Double), ByRef rotFiller As List(Of Double), ByRef xc As Double, ByRef yc As Double, ByRef r As Double)
            If Me.IsTwoStage Then

            Else

            End If
        End Sub

        ''' <summary>
        ''' Mode 2 returns the stored Z and ignores both arguments. Mode 1 gives zc - HTOTAL, and
        ''' mode 0 gives zc - R + HTOTAL, measured up from the bottom of a circle of radius R
        ''' centred at zc. For example, zc = 10, R = 3, HTOTAL = 2 gives 9 in mode 0 and 8 in mode
        ''' 1. Any other mode reaches the end without a Return and yields 0.
        ''' </summary>
        Public Function GetZc(ByRef zc As Double, ByRef R As Double) As Double
            If Me.PositionDefinition = 2 Then
                Return Z
            ElseIf Me.PositionDefinition = 1 Then
                '***********************************************************************************1
                Return (zc - Me.HTOTAL)
            ElseIf Me.PositionDefinition = 0 Then
                '********************************************************************************************0 revisionata 5-7-2020
                Return zc - R + Me.HTOTAL
            Else
            End If
        End Function
        ''' <summary>
        ''' Same modes as GetZc but using H2. In mode 2 it returns H2 itself, not Z. For example, zc
        ''' = 10, R = 3, H2 = 1 gives 8 in mode 0 and 9 in mode 1. Any other mode yields 0.
        ''' </summary>
        Public Function GetZc2(ByRef zc As Double, ByRef R As Double) As Double
            If Me.PositionDefinition = 2 Then
                Return Me.H2
            ElseIf Me.PositionDefinition = 1 Then
                '***********************************************************************************1
                Return zc - Me.H2
            ElseIf Me.PositionDefinition = 0 Then
                '********************************************************************************************0 revisionata 5-7-2020
                Return zc - R + Me.H2
            Else
            End If
        End Function

        ''' <summary>
        ''' Writes one element with an ID attribute and one child per field. The child names must
        ''' stay equal to the cases in ReadXML, or values are silently dropped on reload.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TunnelFillerSettings")
            w.WriteStartElement(GENNAME)
            '@********************************************container for the earth filler structural data
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("IsTwoStage", Me.IsTwoStage)
            w.WriteElementString("PositionDefinition", Me.PositionDefinition)
            w.WriteElementString("HTOTAL", Me.HTOTAL)
            w.WriteElementString("H2", Me.H2)
            w.WriteElementString("RTOP", Me.RTOP)
            w.WriteElementString("Z", Me.Z)
            w.WriteElementString("ConcMatIndex1", Me.ConcMatIndex1)
            w.WriteElementString("ConcMatIndex2", Me.ConcMatIndex2)
            w.WriteElementString("BaseOpeningType", Me.BaseOpeningType)
            w.WriteElementString("BaseOpenH", Me.BaseOpenH)
            w.WriteElementString("BaseOpenW", Me.BaseOpenW)
            w.WriteElementString("RotationDEG", Me.RotationDEG)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child nodes of the settings element. Unknown names are ignored, and missing
        ''' ones leave the current field values unchanged. InnerText is converted implicitly, so
        ''' text that is not a number or Boolean throws InvalidCastException.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xl As XmlNode In wn
                Select Case xl.LocalName
                    Case "IsTwoStage"
                        Me.IsTwoStage = xl.InnerText
                    Case "PositionDefinition"
                        Me.PositionDefinition = xl.InnerText
                    Case "HTOTAL"
                        Me.HTOTAL = xl.InnerText
                    Case "H2"
                        Me.H2 = xl.InnerText
                    Case "RTOP"
                        Me.RTOP = xl.InnerText
                    Case "Z"
                        Me.Z = xl.InnerText
                    Case "ConcMatIndex1"
                        Me.ConcMatIndex1 = xl.InnerText
                    Case "ConcMatIndex2"
                        Me.ConcMatIndex2 = xl.InnerText
                    Case "BaseOpeningType"
                        Me.BaseOpeningType = xl.InnerText
                    Case "BaseOpenH"
                        Me.BaseOpenH = xl.InnerText
                    Case "BaseOpenW"
                        Me.BaseOpenW = xl.InnerText
                    Case "RotationDEG"
                        Me.RotationDEG = xl.InnerText
                End Select
            Next


        End Sub
        ''' <summary>
        ''' Only lengths are multiplied by u.L. For example, u.L = 1000 turns H2 = 1.2345 into
        ''' 1234.5. Position mode, material indices, opening type and the angle RotationDEG are left
        ''' as they are. Rounding to u.rL decimals happens after scaling, so precision is lost only
        ''' in the target units.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByVal DoRound As Boolean)
            Me.H2 *= u.L
            Me.HTOTAL *= u.L
            Me.RTOP *= u.L
            Me.Z *= u.L
            Me.BaseOpenH *= u.L
            Me.BaseOpenW *= u.L
            If DoRound Then
                Me.H2 = Math.Round(Me.H2, u.rL)
                Me.HTOTAL = Math.Round(Me.HTOTAL, u.rL)
                Me.RTOP = Math.Round(Me.RTOP, u.rL)
                Me.Z = Math.Round(Me.Z, u.rL)
                Me.BaseOpenH = Math.Round(Me.BaseOpenH, u.rL)
                Me.BaseOpenW = Math.Round(Me.BaseOpenW, u.rL)
            End If
        End Sub
    End Class
    ''' <summary>
    ''' One fire setting that applies from StageNumber onward until a later record overrides it.
    ''' </summary>
    Public Class TunnelFireOptions    'nuova versione
        Public StageNumber As Integer
        Public IsActive As Boolean
        Public FireRatingMin As Double = 240.0#

        Public Function Clone() As TunnelFireOptions
            Dim C As New TunnelFireOptions
            C.StageNumber = Me.StageNumber
            C.IsActive = Me.IsActive
            C.FireRatingMin = Me.FireRatingMin
            Return C
        End Function
        ''' <summary>
        ''' Wraps the list in one element. Each item gets its list position 0, 1, 2… as its ID,
        ''' converted implicitly to a string.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of TunnelFireOptions), ByRef ID As String, Optional ByVal GENNAME As String = "TunnelFireOptionsList")
            '************************************
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim index As Integer = -1
            For Each tfo As TunnelFireOptions In L
                index += 1
                tfo.WriteToXML(w, index, "TunnelFireOptions")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces T entirely. Only child elements named TunnelFireOptions are read, in document
        ''' order, and their ID attributes are not used.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef xl As XmlNodeList, ByRef T As List(Of TunnelFireOptions))
            T.Clear()
            For Each w As XmlNode In xl

                Select Case w.LocalName
                    Case "TunnelFireOptions"
                        Dim Tf As New TunnelFireOptions
                        Tf.ReadXML(w.ChildNodes)
                        T.Add(Tf)
                End Select
            Next

        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "TunnelFireOptions")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("StageNumber", Me.StageNumber)
            w.WriteElementString("IsActive", Me.IsActive)
            w.WriteElementString("FireRatingMin", Me.FireRatingMin)
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xl As XmlNode In wn
                Select Case xl.LocalName
                    Case "StageNumber"
                        Me.StageNumber = xl.InnerText
                    Case "IsActive"
                        Me.IsActive = xl.InnerText
                    Case "FireRatingMin"
                        Me.FireRatingMin = xl.InnerText
                End Select
            Next


        End Sub

        ''' <summary>
        ''' Returns the record with the highest StageNumber not above MyN. Because the test uses
        ''' &gt;=, ties go to the later item in the list. For example, stages [0, 3, 3, 5] with MyN
        ''' = 4 return the item at index 2. It returns Nothing when the list is empty or no record
        ''' qualifies. The returned object is the list's own item, so edits to it change the list.
        ''' </summary>
        Public Shared Function ReturnLastPropertiesAtStage(ByRef MyN As Integer, ByRef L As List(Of TunnelFireOptions)) As TunnelFireOptions
            If L.Count = 0 Then
                Return Nothing
            End If
            Dim i As Integer = -1 'item index
            Dim iLast As Integer = -1  'index of last applicable item up to stage MyN
            Dim StageLastApplicable As Integer = -1 'stage last applicable 
            For Each TF As TunnelFireOptions In L
                i += 1
                If TF.StageNumber <= MyN And TF.StageNumber >= StageLastApplicable Then
                    StageLastApplicable = TF.StageNumber
                    iLast = i
                End If
            Next
            If iLast >= 0 Then
                Return L.Item(iLast)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Only records with StageNumber above MyN move up by one; a record at MyN itself stays.
        ''' For example, stages 0, 2, 3 with MyN = 2 become 0, 2, 4. A Nothing list is left alone.
        ''' </summary>
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef L As List(Of MOD_Tunnels.TunnelFireOptions))
            'inserisce un nuovo stage del tunnel prima dello stage MyN
            'tutti gli stage successivi sono traslati di 1
            If L IsNot Nothing Then
                For Each to0 As MOD_Tunnels.TunnelFireOptions In L
                    If to0.StageNumber > MyN Then
                        to0.StageNumber += 1
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Every pass walks backwards so that RemoveAt does not skip the next item. Records at MyN
        ''' are dropped and later ones shift down: for example, 0, 2, 4 with MyN = 2 become 0, 3.
        ''' The last pass removes anything pushed below 0, such as stage 0 when MyN = -1.
        ''' </summary>
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef L As List(Of MOD_Tunnels.TunnelFireOptions))
            'Elimina uno stage MyN e sposta indietro tutte le successive stati quelle successive
            For i As Integer = L.Count - 1 To 0 Step -1
                If L.Item(i).StageNumber = MyN Then
                    L.RemoveAt(i)
                End If
            Next
            For i As Integer = L.Count - 1 To 0 Step -1
                If L.Item(i).StageNumber > MyN Then
                    L.Item(i).StageNumber -= 1
                End If
            Next
            For i As Integer = L.Count - 1 To 0 Step -1
                If L(i).StageNumber < 0 Then L.RemoveAt(i)
            Next
        End Sub

    End Class

    ''' <summary>
    ''' A line load inside the tunnel, with a spread width and an offset from the centre elevation.
    ''' Its per-stage data lives in the wrapped LineLoad.
    ''' </summary>
    Public Class TunnelInternalLoad
        Public PositionLeft As Boolean 'se vero allora è l'elemento superiore della scala
        Public OffsetFromCenterEL As Double = 0.0#
        Public MyL As New LineLoad
        Public UseDistributionWidth As Boolean = True
        Public DistributionWidth As Double = 1.0#
        Public Sub New()

        End Sub
        ''' <summary>
        ''' MyU = 1 starts DistributionWidth at 3 instead of the field default of 1. Any other value
        ''' keeps 1.
        ''' </summary>
        Public Sub New(ByVal MyU As Integer)
            If MyU = 1 Then DistributionWidth = 3.0#
        End Sub
        ''' <summary>
        ''' The line load is copied into the new instance's own LineLoad, so the clone does not
        ''' share MyL with the source.
        ''' </summary>
        Public Function Clone() As TunnelInternalLoad
            Dim LOAD As New TunnelInternalLoad
            LOAD.PositionLeft = PositionLeft
            MyL.Copy(LOAD.MyL, False)
            LOAD.UseDistributionWidth = Me.UseDistributionWidth
            LOAD.DistributionWidth = Me.DistributionWidth
            LOAD.OffsetFromCenterEL = Me.OffsetFromCenterEL
            Return LOAD
        End Function
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "TunnelInternalLoad")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("PositionLeft", PositionLeft)
            w.WriteElementString("OffsetFromCenterEL", Me.OffsetFromCenterEL)
            w.WriteElementString("DistributionWidth", DistributionWidth)
            MyL.WriteToXML(w, "MyL")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The line load's data is read from a child element named LineLoad by LineLoad's own
        ''' reader. The other fields are converted implicitly from InnerText.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xl As XmlNode In wn

                Select Case xl.LocalName
                    Case "PositionLeft"
                        PositionLeft = xl.InnerText
                    Case "DistributionWidth"
                        Me.DistributionWidth = xl.InnerText
                    Case "OffsetFromCenterEL"
                        Me.OffsetFromCenterEL = xl.InnerText
                    Case "LineLoad"
                        MyL.ReadXML(xl.ChildNodes)
                End Select
            Next
        End Sub
        Public Sub AddStage()
            'aggiunge uno stage al range dell'oggtto 
            MyL.AddStage()
        End Sub
        ''' <summary>
        ''' Rebuilds the line load's stage storage for nST stages through RedimLineLoad.
        ''' </summary>
        Public Sub ResetStages(ByRef nST As Integer)
            '************************resetta tutti gli stages
            RedimLineLoad(MyL, nST)
        End Sub
        ''' <summary>
        ''' Passes the upper bound of the IsActive array as the current last stage index, so that
        ''' array must already be sized.
        ''' </summary>
        Public Sub DeleteStage(ByRef iST As Integer)
            Dim iSTU As Integer = MyL.IsActive.GetUpperBound(0)
            MyL.Delete_Stage(iST, iSTU)
        End Sub
        ''' <summary>
        ''' After one slot is appended, slot i is paired with slot i - 1 from the top down to MyN +
        ''' 1. Going top-down lets each stage move before its slot is overwritten. For example, with
        ''' upper bound 4 and MyN = 1, the pairs are 3→4, 2→3 and 1→2, so stage MyN's data also
        ''' fills slot MyN + 1.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer)
            MyL.AddStage()
            Dim iSTU As Integer = MyL.IsActive.GetUpperBound(0)
            For i As Integer = iSTU To MyN + 1 Step -1
                MyL.CopyStage(i - 1, i)
            Next
        End Sub
        ''' <summary>
        ''' Scales the two local lengths by u.L and hands the line load to ModifyUnits_LineLoads
        ''' with the same DoRound. The local fields are rounded to u.rL decimals only after scaling.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByVal DoRound As Boolean)
            Me.DistributionWidth *= u.L
            Me.OffsetFromCenterEL *= u.L
            ModifyUnits_LineLoads(MyL, u, DoRound, Nothing)
            If DoRound Then
                Me.DistributionWidth = Math.Round(Me.DistributionWidth, u.rL)
                Me.OffsetFromCenterEL = Math.Round(Me.OffsetFromCenterEL, u.rL)
            End If
        End Sub

    End Class


End Module
