' Turns vertical strip surcharges, and line loads recast as narrow strips, into lateral pressures
' on a wall's spring nodes for one stage at a time. A Surcharge keeps its two plan end points plus
' a list of per-stage records holding end elevations and end intensities; its x, z, Qz and
' IsActive accessors clamp the stage index to the last stored stage.
' StripSurcharges_ApplyFromVerticalStressAndKa picks one of several ways to spread the vertical
' load down to the wall: two-way slope spreading, one-direction banding between projection lines,
' an elastic strip solution, or the CIRIA routine. Each of these fills left and right
' vertical-stress arrays indexed like MyW.RES.EL, where index 0 is the highest node.
' Surcharge_ApplySVE_toQ then turns those arrays into lateral pressure with Ka, Ko or a Ka–Ko
' blend, adding left-side values into QpresI/QpresJ and subtracting right-side ones.
Option Explicit On

Imports HelixPile.ModMain
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_Surcharge
Imports HelixPile.MOD_SVE
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_DeepCalculator
Imports HelixPile.MODsoils
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_LoadCombinations
Imports System.Math
Imports System.Xml

''' <summary>
''' This Module performs the calculations for a horizontal Distributed SURCHARGE loads on the deep foundation wall
''' </summary>
Module MOD_StripSurcharges

    ''' <summary>
    ''' Numeric codes for the elasticity equation choices, numbered 0 to 4.
    ''' </summary>
    Public Const ElasticityEquation_Default = 0
    Public Const ElasticityEquation_Boussinesq = 1
    Public Const ElasticityEquation_Terzaghi = 2
    Public Const ElasticityEquation_DB33T1008_2014 = 3
    Public Const ElasticityEquation_AREMA = 4

    ''' <summary>
    ''' A strip load between plan points X1 and X2, which all stages share. The end elevations and
    ''' the vertical and horizontal end intensities are kept per stage in Q. Throughout the
    ''' accessors and swaps, index 0 means the X1 end and index 1 means the X2 end.
    ''' </summary>
    Public Class Surcharge

        Public Name As String ' Surcharge Name

        Public X1, X2 As Double ' Surcharge Lateral Position (Global)
        ''' <summary>
        ''' The z accessor returns the class-level elevation only when Q is empty. Otherwise it
        ''' reads the stage records.
        ''' </summary>
        Public Z1, Z2 As Double ' The TOP ELV of the surcharge plate/Ends where the surface load is uniform (Global)
        Public L1, L2 As Double ' Plate Length (X-Direction) in case of Constant or Connected to Pile Heads (L1 & L2 = 0 IF NOT USED)
        Public DetectPath As DetectionPath

        Public IsPermanent As Boolean ' Surcharges can be permanent or they can be assigned per stage
        Public Type As Integer '0=Strip, 1=Plate
        Public LoadIsULT As Boolean
        Public IsSameAllStages As Boolean
        Public LoadIsRelativeToPile As Boolean
        Public WallIndex As Integer ' If positive & larger or equal Zero(0), THIS IS A TIEBACK ANCHOR SPRING, othewise is SURCHARGE

        ''' <summary>
        ''' Getters clamp the stage index to Q.Count - 1. SetZ, SetActive, CopyStage and
        ''' MultiplyLoads index Q directly, so the stage must exist before they are called.
        ''' </summary>
        Public Q As List(Of SurchargeStageParameters) ' Surcharge propertie per stage

        Public IsOnWall As Boolean
        Public KeepBehindWall As Boolean
        Public XkeepBack As Double
        Public CutOffAboveElevation As Boolean ' also activate capping to a maximum elevation
        Public IsSurface As Boolean ' USED TO APPLY STRIP SYRCHARGES ON TOP OF THE INITIAL VERTICAL SURFACE
        Public IsElastic As Boolean
        Public IsAtleft As Boolean

        Public IsFieldSurcharge As Boolean ' USED TO IDENTIFY A SURFACE LOAD AFECTING THE BEHIND FIELD OF A WALL (PARTICULARLY USED TO APPLY CONCENTRATED LEFT FIELD LOADS USING STRUCTURE LOAD OBJECTS)

        Public WallIndexList As List(Of Integer)

        Public LoadCalcType As Integer ' This is used to define the PRESSURE Method of MOKEN or NORVODEX Spring load pressure method to be used Moken = 0 NORVODEX = 1
        Public NORVODEX_Method As Integer ' 0= MOKEN, 1=NORVODEX 2007, 2=NORVODEX 1996


        ''' <summary>
        ''' The instance starts with an empty Q. RedimStages, CreateStages or RedimPreserveStages
        ''' must run before any setter that indexes a stage.
        ''' </summary>
        Public Sub New()
            DetectPath = New DetectionPath(0, 0, 0, 0)
            Q = New List(Of SurchargeStageParameters)
            IsAtleft = True
            LoadCalcType = 0
            NORVODEX_Method = 1
        End Sub


        ''' <summary>
        ''' The result holds only what Copy transfers. Every other field keeps the constructor
        ''' default.
        ''' </summary>
        Public Function Clone() As Surcharge
            Clone = New Surcharge
            Copy(Clone)
        End Function

        ''' <summary>
        ''' Only index 0 writes X1. Any other index writes X2, which matches how the x accessor
        ''' reads.
        ''' </summary>
        Public Sub SetX(ByRef indx As Integer, ByRef Xval As Double)
            If indx = 0 Then
                X1 = Xval
            Else
                X2 = Xval
            End If
        End Sub

        ''' <summary>
        ''' Writes the elevation of one stage record. The class-level Z1/Z2 stay unchanged.
        ''' </summary>
        Public Sub SetZ(ByRef indx As Integer, ByRef Zval As Double, ByRef MyN As Integer)
            If indx = 0 Then
                Q(MyN).Z1 = Zval
            Else
                Q(MyN).Z2 = Zval
            End If
        End Sub

        ''' <summary>
        ''' Marks one existing stage as loaded or unloaded. Stages that are not set stay False,
        ''' because that is the Boolean default.
        ''' </summary>
        Public Sub SetActive(ByRef MyN As Integer, Optional val As Boolean = True)
            Q(MyN).IsActive = val
        End Sub

        Public Sub Copy(ByRef S2 As Surcharge)
            Dim i As Integer

            ' S2 is passed ByRef, so a Nothing target is replaced by a new instance that the
            ' caller then sees.
            If S2 Is Nothing Then S2 = New Surcharge

            ' Only the fields listed here are copied. CutOffAboveElevation, IsElastic, keep-back,
            ' side, detection and NORVODEX settings keep the target's own values. Stages are
            ' deep-copied into a cleared list.
            S2.Name = Name
            S2.X1 = X1
            S2.X2 = X2
            S2.Z1 = Z1
            S2.Z2 = Z2
            S2.L1 = L1
            S2.L2 = L2

            S2.IsPermanent = IsPermanent
            S2.Type = Type
            S2.LoadIsRelativeToPile = LoadIsRelativeToPile
            S2.LoadIsULT = LoadIsULT
            S2.IsSameAllStages = IsSameAllStages
            S2.WallIndex = WallIndex
            S2.IsFieldSurcharge = IsFieldSurcharge
            S2.IsPermanent = IsPermanent
            S2.IsSurface = IsSurface
            S2.IsOnWall = IsOnWall

            ' Clearing first drops any stages the target already had instead of merging with them.
            S2.Q.Clear()

            For i = 0 To Q.Count - 1
                Dim tempQ As New SurchargeStageParameters
                ' Each stage is copied field by field into a new record. The two surcharges
                ' therefore never share a stage object, and later edits to one do not reach the
                ' other.
                Q(i).Copy(tempQ)
                S2.Q.Add(tempQ)
            Next i

        End Sub

        ''' <summary>
        ''' With stages 0..3 stored, asking for stage 7 returns stage 3's flag, because of the
        ''' clamping. With no stages, or a negative index, the result is False.
        ''' </summary>
        Public Function IsActive(ByRef MyN As Integer) As Boolean
            Dim i As Integer
            i = Min(MyN, Q.Count - 1)
            If i < 0 Then
                IsActive = False
            Else
                IsActive = Q(i).IsActive
            End If
        End Function

        ''' <summary>
        ''' Any n other than 0 selects X2, so callers pass 0 for the X1 end and 1 for the X2 end.
        ''' </summary>
        Public Function x(ByRef n As Integer) As Double
            Select Case n
                Case 0
                    x = X1
                Case Else
                    x = X2
            End Select
        End Function

        ''' <summary>
        ''' Reads the end elevation for the clamped stage. With no stages stored it falls back to
        ''' the class-level elevation. An i other than 0 or 1 gives the Double default of 0.
        ''' </summary>
        Public Function z(ByRef i As Integer, MyN As Integer) As Double
            Dim indx As Integer = Min(MyN, Q.Count - 1)

            Select Case i
                Case 0
                    If indx < 0 Then
                        z = Z1
                    Else
                        z = Q(indx).Z1
                    End If
                Case 1
                    If indx < 0 Then
                        z = Z1
                    Else
                        z = Q(indx).Z2
                    End If
            End Select
        End Function

        ''' <summary>
        ''' Horizontal end intensity for the clamped stage. The result is 0 when Q is empty or when
        ''' i is neither 0 nor 1.
        ''' </summary>
        Public Function Qx(ByRef i As Integer, ByRef MyN As Integer) As Double
            Dim indx As Integer = Min(MyN, Q.Count - 1)
            If indx < 0 Then
                Return 0
            Else
                Select Case i
                    Case 0
                        Return Q(indx).qX1
                    Case 1
                        Return Q(indx).qX2
                End Select
            End If
        End Function

        ''' <summary>
        ''' Vertical end intensity for the clamped stage, which every distribution routine below
        ''' reads. For example, if stages 0..2 are stored, stage 5 reads stage 2's values. The
        ''' result is 0 when Q is empty.
        ''' </summary>
        Public Function Qz(ByRef i As Integer, ByRef MyN As Integer) As Double
            Dim indx As Integer = Min(MyN, Q.Count - 1)
            If indx < 0 Then
                Return 0
            Else
                Select Case i
                    Case 0
                        Return Q(indx).qZ1
                    Case 1
                        Return Q(indx).qZ2
                End Select
            End If
        End Function

        ''' <summary>
        ''' Writes one Surcharge element carrying the ID attribute, then scalar child elements, then
        ''' one SurchargeStageParameters element per stage. ReadFromXML matches children by element
        ''' name, so the order of the children does not matter when reading.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            Dim i, Ncount As Integer

            w.WriteStartElement("Surcharge")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            ' Values are written by implicit string conversion and read back with CDbl and CBool,
            ' both of which use the current culture. Keep-back, side, detection, wall list and
            ' NORVODEX settings are not written, so they come back with constructor defaults.
            w.WriteElementString("Z1", Z1)
            w.WriteElementString("Z2", Z2)
            w.WriteElementString("X1", X1)
            w.WriteElementString("X2", X2)
            w.WriteElementString("L1", L1)
            w.WriteElementString("L2", L2)
            w.WriteElementString("WallIndex", WallIndex)

            w.WriteElementString("IsPermanent", IsPermanent)
            w.WriteElementString("Type", Type)
            w.WriteElementString("LoadIsULT", LoadIsULT)
            w.WriteElementString("IsSameAllStages", IsSameAllStages)
            w.WriteElementString("LoadIsRelativeToPile", LoadIsRelativeToPile)
            w.WriteElementString("IsOnWall", IsOnWall)
            w.WriteElementString("CutOffAboveElevation", CutOffAboveElevation)
            w.WriteElementString("IsSurface", IsSurface)
            w.WriteElementString("IsElastic", IsElastic)
            w.WriteElementString("IsFieldSurcharge", IsFieldSurcharge)

            ' Nstages stores the last index, not the count. For example, three stages write 2, and
            ' the loop that follows emits all three stage elements.
            Ncount = Q.Count - 1
            w.WriteElementString("Nstages", Ncount)

            For i = 0 To Ncount
                Q(i).WriteToXML(w, i)
            Next i

            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Q is cleared and rebuilt only from the SurchargeStageParameters children, in document
        ''' order, so the stage count comes from those elements. Unknown elements are skipped, and
        ''' fields with no element keep their current values.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As XmlNode)
            Dim i, ID As Integer

            Q.Clear()

            For Each node As XmlNode In XL.ChildNodes

                Select Case node.LocalName

                    Case "Name" : Name = node.InnerText
                    Case "Z1" : Z1 = CDbl(node.InnerText)
                    Case "Z2" : Z2 = CDbl(node.InnerText)
                    Case "X1" : X1 = CDbl(node.InnerText)
                    Case "X2" : X2 = CDbl(node.InnerText)
                    Case "L1" : L1 = CDbl(node.InnerText)
                    Case "L2" : L2 = CDbl(node.InnerText)
                    Case "WallIndex" : WallIndex = CInt(node.InnerText)

                    Case "IsPermanent" : IsPermanent = CBool(node.InnerText)
                    Case "Type" : Type = CInt(node.InnerText)
                    Case "LoadIsULT" : LoadIsULT = CBool(node.InnerText)
                    Case "IsSameAllStages" : IsSameAllStages = CBool(node.InnerText)
                    Case "LoadIsRelativeToPile" : LoadIsRelativeToPile = CBool(node.InnerText)
                    Case "IsOnWall" : IsOnWall = CBool(node.InnerText)
                    Case "CutOffAboveElevation" : CutOffAboveElevation = CBool(node.InnerText)
                    Case "IsSurface" : IsSurface = CBool(node.InnerText)
                    Case "IsElastic" : IsElastic = CBool(node.InnerText)
                    Case "IsFieldSurcharge" : IsFieldSurcharge = CBool(node.InnerText)

                    Case "Nstages"
                        ID = CInt(node.InnerText)
                    ' Each stage element becomes a new record appended at the next index. The ID
                    ' attribute is not read back.
                    Case "SurchargeStageParameters"
                        Dim tempQ As New SurchargeStageParameters
                        tempQ.ReadFromXML(node)
                        Q.Add(tempQ)
                End Select

            Next node

        End Sub

        ''' <summary>
        ''' Appends a copy of the last stage, so a new stage starts with the previous stage's loads,
        ''' elevations and active flag. Q must already hold at least one stage, because index
        ''' Q.Count - 1 is read.
        ''' </summary>
        Public Sub AddStage()
            Dim temp As New SurchargeStageParameters
            Q(Q.Count - 1).Copy(temp)
            Q.Add(temp)
        End Sub '   AddStage

        ''' <summary>
        ''' Overwrites stage i2 in place with the values of stage i1. Both indexes must already
        ''' exist.
        ''' </summary>
        Public Sub CopyStage(ByRef i1 As Integer, ByRef i2 As Integer)
            Q(i1).Copy(Q(i2))
        End Sub
        ''' <summary>
        ''' Uses a blank record as the template, so the stages it creates are inactive with zero
        ''' loads and elevations.
        ''' </summary>
        Public Sub CreateStages(ByRef nST As Integer)
            Dim tempS As New SurchargeStageParameters
            CreateStages(nST, tempS)
        End Sub  ' Create number of stages (the active stage prop is re-created into the new stages)

        ''' <summary>
        ''' Replaces Q with nST+1 independent copies of the template. For example, nST = 3 gives
        ''' stages 0..3, all equal to tempQQ.
        ''' </summary>
        Public Sub CreateStages(ByRef nST As Integer, ByRef tempQQ As SurchargeStageParameters)
            Dim i As Integer

            Q.Clear()
            For i = 0 To nST
                Dim tempS As New SurchargeStageParameters
                tempQQ.Copy(tempS)
                Q.Add(tempS)
            Next i
        End Sub ' Create number of stages (the active stage prop is re-created into the new stages)

        ''' <summary>
        ''' Discards every stage and creates n+1 blank, inactive ones.
        ''' LineLoad_ApplyToWallWithDistributionAngle relies on this so that Q(MyN) exists before it
        ''' writes to it.
        ''' </summary>
        Public Sub RedimStages(n As Integer)
            Dim i As Integer

            Q.Clear()

            For i = 0 To n
                Q.Add(New SurchargeStageParameters)
            Next i
        End Sub

        ''' <summary>
        ''' Resizes Q to nST+1 stages and keeps the existing ones. Shrinking removes stages from the
        ''' end. Growing copies forward: for 2 stages grown to nST = 4, the new stages 2, 3 and 4
        ''' all equal stage 1.
        ''' </summary>
        Public Sub RedimPreserveStages(ByRef nST As Integer)
            Dim i As Integer

            If Q.Count = 0 Then
                For i = 0 To nST
                    Q.Add(New SurchargeStageParameters)
                Next i
            ElseIf Q.Count - 1 > nST Then
                For i = Q.Count - 1 To nST + 1 Step -1
                    Q.RemoveAt(i)
                Next i
            ElseIf Q.Count - 1 < nST Then
                For i = Q.Count To nST
                    Q.Add(New SurchargeStageParameters)
                    ' The copy must follow the Add, because Q(i) exists only once it has been
                    ' appended. Each new stage copies the one just before it, so the last original
                    ' stage spreads forward.
                    Q(i - 1).Copy(Q(i))
                Next i
            End If
        End Sub ' Resize or preserve number of stages

        ''' <summary>
        ''' Multiplies every length by U.L: both ends, plate lengths, class and stage elevations,
        ''' and keep-back. Multiplies every stage intensity, horizontal and vertical, by U.S. When
        ''' DoRound is True, lengths are rounded to U.rL digits and intensities to U.rS digits.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Dim i, n As Integer

            n = Q.Count - 1

            X1 *= U.L
            X2 *= U.L

            Z1 *= U.L
            Z2 *= U.L
            L1 *= U.L
            L2 *= U.L

            For i = 0 To n

                Q(i).qX1 *= U.S
                Q(i).qX2 *= U.S
                Q(i).qZ1 *= U.S
                Q(i).qZ2 *= U.S
                Q(i).Z1 *= U.L
                Q(i).Z2 *= U.L

            Next i

            XkeepBack *= U.L

            ' Rounding comes after all the multiplications, so it acts on the converted values
            ' rather than the original ones.
            If DoRound Then
                For i = 0 To n
                    Q(i).qX1 = Math.Round(Q(i).qX1, U.rS)
                    Q(i).qX2 = Math.Round(Q(i).qX2, U.rS)
                    Q(i).qZ1 = Math.Round(Q(i).qZ1, U.rS)
                    Q(i).qZ2 = Math.Round(Q(i).qZ2, U.rS)
                    Q(i).Z1 = Math.Round(Q(i).Z1, U.rL)
                    Q(i).Z2 = Math.Round(Q(i).Z2, U.rL)
                Next i

                XkeepBack = Math.Round(XkeepBack, U.rL)
                X1 = Math.Round(X1, U.rL)
                X2 = Math.Round(X2, U.rL)
                Z1 = Math.Round(Z1, U.rL)
                Z2 = Math.Round(Z2, U.rL)
                L1 = Math.Round(L1, U.rL)
                L2 = Math.Round(L2, U.rL)
            End If
        End Sub

        ''' <summary>
        ''' Reverses the strip's direction. X1/X2 swap, and so do each stage's end elevations and
        ''' both intensity pairs. The load shape stays where it was, but index 0 now refers to the
        ''' other end.
        ''' </summary>
        Public Sub Swap_Surcharge_Points()
            Dim n, i As Integer

            n = Q.Count - 1

            SwapValues(X1, X2)

            For i = 0 To n

                SwapValues(Q(i).Z1, Q(i).Z2)
                SwapValues(Q(i).qX1, Q(i).qX2)
                SwapValues(Q(i).qZ1, Q(i).qZ2)

            Next i

        End Sub

        ''' <summary>
        ''' Applies the factor to every stored stage through the per-stage overload.
        ''' </summary>
        Public Sub MultiplyLoads(ByRef LF As Double)
            Dim i As Integer
            For i = 0 To Q.Count - 1
                MultiplyLoads(LF, i)
            Next i
        End Sub
        ''' <summary>
        ''' Scales both the vertical and horizontal end intensities of one stage. Positions and
        ''' elevations stay unchanged, and MyN must exist.
        ''' </summary>
        Public Sub MultiplyLoads(ByRef LF As Double, ByRef MyN As Integer)
            Q(MyN).qX1 *= LF
            Q(MyN).qX2 *= LF
            Q(MyN).qZ1 *= LF
            Q(MyN).qZ2 *= LF
        End Sub


        ''' <summary>
        ''' X always shifts by DX. Elevations shift only when DZ is nonzero, and then both the
        ''' class-level values and every stage's values move by the same amount.
        ''' </summary>
        Public Sub Move(ByRef DX As Double, ByRef DZ As Double)
            Dim i As Integer

            X1 += DX
            X2 += DX
            If DZ <> 0 Then
                Z1 += DZ
                Z2 += DZ
                For i = 0 To Q.Count - 1
                    Q(i).Z1 += DZ
                    Q(i).Z2 += DZ
                Next i
            End If

        End Sub

    End Class

    ''' <summary>
    ''' State of one strip in one stage: whether it acts, the vertical (qZ) and horizontal (qX)
    ''' intensities, and the end elevations. Suffix 1 belongs to the X1 end, which Surcharge reads
    ''' as index 0, and suffix 2 to the X2 end.
    ''' </summary>
    Public Class SurchargeStageParameters
        Public IsActive As Boolean
        Public qZ1 As Double ' value of distributed load for vertical load
        Public qZ2 As Double ' value of distributed load for vertical load
        Public qX1 As Double ' value of distributed load for horizontal load
        Public qX2 As Double ' value of distributed load for horizontal load
        Public Z1 As Double ' elevation of the Begining of distributed load
        Public Z2 As Double

        Public Sub New()
        End Sub

        ''' <summary>
        ''' S2 is ByRef, so a Nothing target becomes a new record that the caller receives.
        ''' </summary>
        Public Sub Copy(ByRef S2 As SurchargeStageParameters)
            If S2 Is Nothing Then S2 = New SurchargeStageParameters
            S2.IsActive = IsActive
            S2.qX1 = qX1
            S2.qX2 = qX2
            S2.qZ1 = qZ1
            S2.qZ2 = qZ2
            S2.Z1 = Z1
            S2.Z2 = Z2
        End Sub
        ''' <summary>
        ''' ID goes only into an attribute. Values are written by implicit string conversion and
        ''' read back with CBool/CDbl, both of which use the current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SurchargeStageParameters")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("IsActive", IsActive)
            w.WriteElementString("qZ1", qZ1)
            w.WriteElementString("qZ2", qZ2)
            w.WriteElementString("qX1", qX1)
            w.WriteElementString("qX2", qX2)
            w.WriteElementString("Z1", Z1)
            w.WriteElementString("Z2", Z2)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fields with no matching child element keep their existing values. Other element names
        ''' are ignored.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As XmlNode)

            For Each node As XmlNode In XL.ChildNodes

                Select Case node.LocalName

                    Case "IsActive" : IsActive = CBool(node.InnerText)
                    Case "qZ1" : qZ1 = CDbl(node.InnerText)
                    Case "qZ2" : qZ2 = CDbl(node.InnerText)
                    Case "qX1" : qX1 = CDbl(node.InnerText)
                    Case "qX2" : qX2 = CDbl(node.InnerText)
                    Case "Z1" : Z1 = CDbl(node.InnerText)
                    Case "Z2" : Z2 = CDbl(node.InnerText)

                End Select

            Next node

        End Sub
    End Class

    ''' <summary>
    ''' Performs the same reversal as Surcharge.Swap_Surcharge_Points, but on the instance passed
    ''' in.
    ''' </summary>
    Public Sub Swap_Surcharge_Points(ByRef S1 As Surcharge)
        Dim k As Integer

        With S1

            SwapValues(.X1, .X2)

            For k = 0 To .Q.Count - 1

                SwapValues(.Q(k).Z1, .Q(k).Z2)

                SwapValues(.Q(k).qX1, .Q(k).qX2)
                SwapValues(.Q(k).qZ1, .Q(k).qZ2)

            Next k
        End With
    End Sub


    ''' <summary>
    ''' Routes one strip to a spreading method. OptDistApproach 5 goes to the CIRIA routine and
    ''' returns, ignoring the elasticity option and the two-way flag. Otherwise, when elasticity is
    ''' off, IsTwoWay chooses two-way slope spreading or one-direction banding. When elasticity is
    ''' on, the elastic strip transfer is used. THETAdegV is treated as an angle from vertical by
    ''' the callees.
    ''' </summary>
    Public Sub StripSurcharges_ApplyFromVerticalStressAndKa(ByRef S1 As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection _
                                                  , ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef IsTwoWay As Boolean _
                                                  , ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As General_SoilCode, ByRef OptUseElasticityToSV As Boolean _
                                                  , ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef OptDistApproach As Integer _
                                                  , ByRef MyWi As WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim OptIgnoreBelowExc, OptIgnoreLeftProj As Boolean

        If OptDistApproach = 5 Then
            StripSurcharge_CiriaSP95_1993_MEthod(MyN, MyW, DS, ST, S1, tempUserCode, MySoils, MyLF, MyWi, P3)
            Exit Sub
        End If

        If OptUseElasticityToSV = False Then

            If IsTwoWay = True Then
                StripSurcharges_ApplyFromVerticalStressAndKaTwoWay(S1, MyW, ST, DS, MyN, THETAdegV, MyLF, MyWi)
            Else ' ONE WAY SURCHARGE

                ' Approach 7 makes the one-direction routine zero every stress from the index
                ' returned by Find_iExc downward.
                If OptDistApproach = 7 Then OptIgnoreBelowExc = True
                StripSurcharge_ApplyFromVerticalStressAndKaOneDirection(S1, MyW, ST, DS, MyN, THETAdegV, MyLF, OptConsiderSoilPHI, tempUserCode, MyWi, OptIgnoreBelowExc, P3)

            End If

        Else ' DISTRIBUTION IS BASSED ON ELASTICITY SOLUTIONS

            StripSurcharge_ElasticToVerticalThenKa(S1, MyN, MyW, ST, MyLF, DS, MyB, MySoils, tempUserCode, MyWi, P3)

        End If

    End Sub

    ''' <summary>
    ''' Computes and applies LATERAL PRESSURE distribution on the wall achieved from TWO-WAY Vertical surcharges
    ''' </summary>
    Public Sub StripSurcharges_ApplyFromVerticalStressAndKaTwoWay(ByRef S1 As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection _
                                                         , ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef MyWi As WallInstance)

        Dim n, i As Integer

        ' All stress arrays share the wall's node count. Index 0 is the top node and the upper
        ' bound is the lowest node.
        n = MyW.RES.EL.GetUpperBound(0)

        Dim SVL(n), SVLJ(n) As Double
        Dim SVR(n), SVRJ(n) As Double
        Dim XlimL, XlimR As Double

        ' The horizontal limits come from the outermost stage surface points: the first left point
        ' and the last right point.
        XlimL = ST.SurfaceL(0).X
        XlimR = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X
        ' Converts the angle from vertical into a slope angle from horizontal. For example, 30
        ' degrees becomes 60 degrees, a fall of about 1.73 per unit of horizontal run.
        Dim Theta As Double = (90 - THETAdegV) * (PI / 180)

        ' Only one side receives stress. A strip whose X2 end lies at or left of the wall line
        ' loads SVL; otherwise it loads SVR.
        StripSurcharge_ApplyToVerticalStress(S1, MyW, ST, DS, MyN, XlimL, XlimR, SVL, SVR, Theta, MyLF)

        Array_Copy(SVL, SVLJ, -1)
        Array_Copy(SVR, SVRJ, -1)

        ' At the first node where left stress begins, the I-face copy is zeroed, so the loaded
        ' band starts on the J face only.
        For i = 1 To n
            If SVL(i) <> 0 And SVL(i - 1) = 0 Then
                SVLJ(i) = 0 : Exit For
            End If
        Next i
        For i = n To 1 Step -1
            If SVL(i) = 0 And SVL(i - 1) <> 0 Then
                SVL(i - 1) = 0 : Exit For
            End If
        Next i

        SurchargeApplyLateralFromVertical(MyW, MyN, ST, SVLJ, SVL, SVRJ, SVR, MyWi)

    End Sub

    Public Sub StripSurcharge_ApplyFromVerticalStressAndKaOneDirection(ByRef S1 As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection _
                                             , ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef OptConsiderSoilPHI As Double _
                                             , ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, OptIgnoreBelowExc As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim n, i, indExc As Integer
        n = MyW.RES.EL.GetUpperBound(0)

        Dim SV1L(n), SVL(n) As Double
        Dim SV1R(n), SVR(n) As Double
        Dim XlimL, XlimR As Double

        XlimL = ST.SurfaceL(0).X
        XlimR = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X
        Dim Theta As Double = (90 - THETAdegV) * (PI / 180)
        ' IDENTIFY A LIMIT, when surcharge and wall overlap
        Dim xLim As Double = MyW.RES.x
        ' A strip whose X1 end lies right of the right surface's first point is measured from that
        ' point instead of the wall line. For example, a wall at x = 0 and a right surface
        ' starting at 0.5 give xLim = 0.5.
        If S1.x(0) > ST.SurfaceR(0).X Then
            xLim = ST.SurfaceR(0).X
        End If
        StripSurcharge_ApplyToVerticalOneDirection(S1, MyN, xLim, ST, DS, XlimL, XlimR, Theta, MyW.RES.EL, SV1L, SVL, SV1R, SVR, MyLF, OptConsiderSoilPHI, tempUserCode, P3)

        ' Zeroing runs from the excavation index down to MyW.Nd on both faces and both sides. A
        ' negative index leaves the arrays as they are.
        If OptIgnoreBelowExc Then
            indExc = Find_iExc(MyW, ST)
            If indExc >= 0 Then
                For i = indExc To MyW.Nd
                    SV1L(i) = 0 : SVL(i) = 0 : SV1R(i) = 0 : SVR(i) = 0
                Next i
            End If
        End If

        Surcharge_ApplySVE_toQ(MyW, MyN, ST, SVL, SV1L, SVR, SV1R, 0, n, MyWi)

    End Sub


    ''' <summary>
    ''' Lateral stress is a coefficient times the vertical stress, taken only for an active spring
    ''' and a nonzero stress. The coefficient is Coulomb Ka when the wall friction is nonzero,
    ''' otherwise Rankine Ka, both from the spring's stage friction. For example, Ka = 0.3 and SV1 =
    ''' 100 give 30.
    ''' </summary>
    Public Function SurchargeOnSpringFromKaSV(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As WallInstance) As Double

        Dim Ka, Kahk, delta As Double

        SurchargeOnSpringFromKaSV = 0
        If S.IsActive(MyN) = True And SV1 <> 0 Then
            delta = Return_ActiveWallFrictionDeltaRAD(MyW, S.Fr(MyN))
            If delta <> 0 Then
                Ka = Coulomb_Ka(S.Fr(MyN), PI / 2, 0.0, delta, True, True)
                Kahk = Ka
            Else
                Ka = Rankine_Ka(S.Fr(MyN), True)
                Kahk = Ka
            End If
            SurchargeOnSpringFromKaSV = Kahk * SV1
        End If

    End Function

    ''' <summary>
    ''' Uses the spring's stage Ko directly. The result is 0 when the spring is inactive or SV1 is
    ''' zero.
    ''' </summary>
    Public Function SurchargeOnSpringFromKoSV(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As WallInstance) As Double

        SurchargeOnSpringFromKoSV = 0
        If S.IsActive(MyN) = True And SV1 <> 0 Then
            SurchargeOnSpringFromKoSV = S.Ko(MyN) * SV1
        End If

    End Function

    ''' <summary>
    ''' Interpolates linearly from the Ka result toward the Ko result by ST.Drive_KaKoRat. For
    ''' example, a Ka result of 30, a Ko result of 50 and a ratio of 0.25 give 30 + 20·0.25 = 35.
    ''' </summary>
    Public Function SurchargeOnSpringFromKaKoSV(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As WallInstance _
                                       , ByRef ST As Stage) As Double

        Dim Sq1, Sq2 As Double

        Sq1 = SurchargeOnSpringFromKaSV(S, MyN, SV1, MyW)
        Sq2 = SurchargeOnSpringFromKoSV(S, MyN, SV1, MyW)
        SurchargeOnSpringFromKaKoSV = Sq1 + (Sq2 - Sq1) * ST.Drive_KaKoRat

    End Function


    ''' <summary>
    ''' Takes the horizontal limits from the outermost stage surface points and hands the whole
    ''' surcharge set to StripSurcharges_ApplyToVerticalStresses.
    ''' </summary>
    Public Sub StripSurcharges_ApplyToVerticalStress(ByRef S1() As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection _
                                      , ByRef MyN As Integer, ByRef SVL() As Double, ByRef SVR() As Double, ByRef THETArad As Double, ByRef TempUserCode As General_SoilCode _
                                      , ByRef SoilCase1 As Integer, ByRef tempECHO As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean _
                                      , ByRef StandardFactor As Double, ByRef MySpaceS As String)

        Dim i As Integer
        Dim XlimL, XlimR As Double

        XlimL = ST.SurfaceL(0).X
        XlimR = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X

        StripSurcharges_ApplyToVerticalStresses(S1, MyW, ST, DS, MyN, SVL, SVR, THETArad, XlimL, XlimR, TempUserCode, SoilCase1, tempECHO, DR_Side _
                                                , UseStandardFactorB, StandardFactor, MySpaceS)

    End Sub

    ''' <summary>
    ''' Adds the spread vertical stress of every active surcharge into SVL/SVR. Each surcharge is
    ''' scaled by its own factor from LoadFactor_StripSurcharge. An array whose upper bound differs
    ''' from the node count is re-dimensioned without Preserve, which clears it; a correctly sized
    ''' array keeps its contents and is added to.
    ''' </summary>
    Public Sub StripSurcharges_ApplyToVerticalStresses(ByRef S1() As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection _
                                       , ByRef MyN As Integer, ByRef SVL() As Double, ByRef SVR() As Double, ByRef THETArad As Double _
                                       , ByRef XlimLglobal As Double, ByRef XlimRglobal As Double, ByRef TempUserCode As General_SoilCode _
                                       , ByRef SoilCase1 As Integer, ByRef tempECHO As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean _
                                       , ByRef StandardFactor As Double, ByRef MySpaceS As String)

        Dim nSVL, nSVR, n, i As Integer

        ' A Nothing or empty surcharge array leaves the stress arrays untouched.
        If S1 Is Nothing Then Exit Sub
        If S1.GetUpperBound(0) < 0 Then Exit Sub

        nSVL = SVL.GetUpperBound(0)
        nSVR = SVR.GetUpperBound(0)
        n = MyW.RES.EL.GetUpperBound(0)
        If nSVL <> n Then ReDim SVL(n)
        If nSVR <> n Then ReDim SVR(n)

        Dim LFpermanent, LF As Double

        For i = 0 To S1.GetUpperBound(0)
            If S1(i).IsActive(MyN) = True Then

                LF = LoadFactor_StripSurcharge(MyN, S1(i), i, DS, ST, TempUserCode, SoilCase1, tempECHO, DR_Side, UseStandardFactorB _
                                                     , StandardFactor, MySpaceS, False, Nothing)
                StripSurcharge_ApplyToVerticalStress(S1(i), MyW, ST, DS, MyN, XlimLglobal, XlimRglobal, SVL, SVR, THETArad, LF)

            End If
        Next i

    End Sub


    ''' <summary>
    ''' Strips whose X2 end lies at or left of the wall line, compared at 4 decimals, load SVL
    ''' evaluated at the wall x. All others load SVR evaluated at the right surface's first point. A
    ''' strip lying wholly beyond the outer limit on its side is skipped. A node gets stress only
    ''' when its J spring on that side is active for the stage.
    ''' </summary>
    Public Sub StripSurcharge_ApplyToVerticalStress(ByRef S1 As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection _
                                          , ByRef MyN As Integer, ByRef XlimLglobal As Double, ByRef XlimRglobal As Double, ByRef SVL() As Double, ByRef SVR() As Double _
                                          , ByRef THETArad As Double, ByRef MyLF As Double)

        Dim i As Integer
        Dim SVtemp As Double
        Dim xLeft, xRight, xMe As Double

        xMe = THETArad
        xLeft = XlimLglobal : xRight = XlimRglobal : SVtemp = 0

        If Round(S1.x(1), 4) <= Round(MyW.RES.x, 4) Then
            If S1.x(1) < XlimLglobal Then GoTo ExitSUB

            xRight = MyW.RES.x
            ' The left limit widens to include the strip's X1 end, so a strip reaching past the
            ' surface edge keeps its full width. The wall line becomes the right limit.
            xLeft = Min(xLeft, S1.x(0))
            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                If MyW.SpLJ(i).IsActive(MyN) = True Then
                    SVtemp = DistributeSurchargeAtXZ(S1, MyN, MyW.RES.x, MyW.RES.EL(i), ST, DS, xLeft, xRight, xMe, MyLF)
                    SVL(i) += SVtemp
                End If
            Next i
        Else

            If S1.x(0) > XlimRglobal Then GoTo ExitSUB

            xLeft = ST.SurfaceR(0).X
            ' Mirror of the left case: the spread starts at the right surface's first point, and
            ' the right limit widens to the strip's X2 end.
            xRight = Max(xRight, S1.x(1))
            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                If MyW.SpRJ(i).IsActive(MyN) = True Then
                    SVtemp = DistributeSurchargeAtXZ(S1, MyN, ST.SurfaceR(0).X, MyW.RES.EL(i), ST, DS, xLeft, xRight, xMe, MyLF)
                    SVR(i) += SVtemp
                End If
            Next i
        End If
ExitSUB:
    End Sub

    ''' <summary>
    ''' Returns 0 when the factor is zero, the stage is inactive, or the surcharge sits on the wall.
    ''' Otherwise it returns the stress from DistributeVerticalSurchageAtXZspecial times LF.
    ''' </summary>
    Public Function DistributeSurchargeAtXZ(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef Z As Double _
                                            , ByRef ST As Stage, ByRef DS As DesignSection, ByRef xLimL As Double, ByRef xLimR As Double _
                                            , ByRef THETArad As Double, ByRef LF As Double) As Double

        DistributeSurchargeAtXZ = 0
        If LF = 0 Then Exit Function
        If S1.IsActive(MyN) = False Then Exit Function
        If S1.IsOnWall = True Then Exit Function

        DistributeSurchargeAtXZ = DistributeVerticalSurchageAtXZspecial(S1, MyN, x, Z, THETArad, xLimL, xLimR)
        DistributeSurchargeAtXZ *= LF

    End Function


    ''' <summary>
    ''' True when every surface point whose x lies inside [xL, xR], ends included, matches Z to 4
    ''' decimals. Also true when no point falls in that range.
    ''' </summary>
    Public Function StageSurfacePointsAreHorizontal(ByRef S() As Dpoint, ByRef xL As Double, ByRef xR As Double, ByRef Z As Double) As Boolean
        Dim i As Integer
        Dim aux As Boolean = True
        For i = 0 To S.GetUpperBound(0)
            If PointIsWithin(S(i).X, xL, xR) = True Then
                If Round(S(i).Y, 4) <> Round(Z, 4) Then aux = False
            End If
        Next i
        Return aux
    End Function

    ''' <summary>
    ''' The range check is inclusive, so points exactly at xL or xR count as inside.
    ''' </summary>
    Public Function PointIsWithin(ByVal x As Double, ByRef xL As Double, ByRef xR As Double) As Boolean
        PointIsWithin = True
        If (x < xL Or x > xR) Then PointIsWithin = False
    End Function

    ''' <summary>
    ''' Keeps the total load q·width constant while spreading it over the effective length at (x,
    ''' Z). For example, q = 100 over a width of 2 spread to 5 gives 40. A zero width or zero
    ''' effective length gives 0.
    ''' </summary>
    Public Function DistributeVerticalSurchargeAtXZ(ByRef q As Double, ByRef xL As Double, ByRef xR As Double, ByRef Zb As Double _
                                                , ByRef x As Double, ByRef Z As Double, ByRef xLimL As Double, ByRef xLimR As Double _
                                                , ByRef THETArad As Double) As Double

        Dim fraction, L As Double

        DistributeVerticalSurchargeAtXZ = 0
        If Abs(xL - xR) = 0 Then Exit Function

        L = EffectiveLengthAtElevationRestricted(xL, xR, Zb, x, Z, xLimL, xLimR, THETArad)
        If L = 0 Then Exit Function
        Return q * Abs(xR - xL) / L

    End Function



    ''' <summary>
    ''' Linearly varying version: Qz0rat from EffectiveBaseLengthAtElevation picks the intensity
    ''' between the two end values, and the result is that intensity times the strip width divided
    ''' by the effective length. For example, end values 100 and 200 with ratio 0.5, width 2 and
    ''' length 4 give 150·2/4 = 75.
    ''' </summary>
    Public Function DistributeVerticalSurchageAtXZspecial(ByRef S As Surcharge, ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double _
                                                            , ByRef THETArad As Double, ByRef XlimL As Double, ByRef XlimR As Double) As Double

        Dim fraction, L, Qz0rat As Double

        DistributeVerticalSurchageAtXZspecial = 0
        If Abs(S.x(1) - S.x(0)) = 0 Then Exit Function

        L = EffectiveBaseLengthAtElevation(S, MyN, X, Z, THETArad, XlimL, XlimR, True, Qz0rat)
        If L = 0 Then Exit Function
        Return (Qz0rat * (S.Qz(1, MyN) - S.Qz(0, MyN)) + S.Qz(0, MyN)) * (S.x(1) - S.x(0)) / L

    End Function


    ''' <summary>
    ''' Splits the strip's surface path into short uniform pieces. Stage surface break points are
    ''' inserted unless the strip is a surface load. Each piece is evaluated at its mid elevation
    ''' and mid intensity with DistributeVerticalSurchargeAtXZ, and the pieces' stresses at (x, z)
    ''' are summed. A zero-width strip returns 0.
    ''' </summary>
    Public Function IntegrateStripSurchargeDistribution(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef z As Double _
                                                        , ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double _
                                                        , ByRef ST As Stage, ByRef DS As DesignSection) As Double

        Dim i, Indx, nseg As Integer
        Dim fp1 As Double = 1    ' Preference= 1 foot or 0.5 feet or 0.2 meters
        Dim seglengthMAX As Double = 10  ' In FT
        Dim Zleft, segL, segZ, segX, segDownZ As Double
        Dim SVtemp, Lseg, qz As Double
        Dim xa(1) As Double
        Dim Za(1) As Double

        IntegrateStripSurchargeDistribution = 0

        xa(0) = S1.x(0) : Za(0) = S1.z(0, MyN)
        xa(1) = S1.x(1) : Za(1) = S1.z(1, MyN)

        If S1.IsSurface = False Then InsertStageSurfacePoints(xa, Za, ST, S1.x(0), S1.x(1), S1.z(0, MyN), S1.z(1, MyN))

        If S1.x(0) <> S1.x(1) Then
            ' Despite its name, Lseg is the intensity gradient per unit x. For example, 100 to 200
            ' over x = 0..10 gives 10 per unit.
            Lseg = (S1.Qz(1, MyN) - S1.Qz(0, MyN)) / (S1.x(1) - S1.x(0))
            fp1 = 1
            If DS.ProjectInfo.UnitSystem > 1 Then fp1 = 0.5  ' In meters
            seglengthMAX = 10  ' In FT

            For i = 0 To xa.GetUpperBound(0) - 1

                ' Each span gets the larger of round(span/fp1) and 10 segments. For example, a 3 m
                ' metric span gives CInt(6) = 6, raised to 10 segments of 0.3, while a 25 ft span
                ' gives 25 segments of 1 ft.
                Indx = CInt((xa(i + 1) - xa(i)) / fp1)
                nseg = Max(Indx, seglengthMAX)
                segL = (xa(i + 1) - xa(i)) / nseg
                segDownZ = (Za(i + 1) - Za(i)) / nseg

                For Indx = 0 To nseg - 1
                    segX = xa(i) + segL * Indx
                    ' segX is the segment's start, while segZ is the elevation at the segment's
                    ' midpoint along the span.
                    segZ = Za(i) + segDownZ * Indx + segDownZ / 2
                    ' Intensity at the segment midpoint. For example, 100 to 200 over x = 0..10
                    ' with a midpoint at 2.5 gives 125.
                    qz = S1.Qz(0, MyN) + Lseg * (segX + segL / 2 - S1.x(0))
                    SVtemp = DistributeVerticalSurchargeAtXZ(qz, segX, segX + segL, segZ, x, z, xLimL, xLimR, THETArad)

                    IntegrateStripSurchargeDistribution += SVtemp
                Next Indx

            Next i
        End If

    End Function

    ''' <summary>
    ''' Rebuilds x()/y() as the strip's two ends with stage surface points in between. Left surface
    ''' points are used when the strip ends at or before the last left point, and right surface
    ''' points when it starts at or after the first right point. Otherwise only the two ends are
    ''' kept. Interior points must lie strictly between the last kept x and x2, so they come out in
    ''' increasing x.
    ''' </summary>
    Public Sub InsertStageSurfacePoints(ByRef x() As Double, ByRef y() As Double, ByRef ST As Stage _
                                        , ByRef x1 As Double, ByRef x2 As Double, ByRef y1 As Double, ByRef y2 As Double)

        Dim i, n As Integer
        ' The incoming arrays are discarded. Only x1, x2, y1 and y2 plus the stage surfaces shape
        ' the result, with end elevations taken from the strip and interior ones from the surface.
        ReDim x(0) : ReDim y(0)
        n = 0 : x(0) = x1 : y(0) = y1
        Dim extX1, extX2 As Integer
        extX1 = ST.SurfaceL.GetUpperBound(0)
        If Round(x2, 4) <= Round(ST.SurfaceL(extX1).X, 4) Then
            For i = 0 To ST.SurfaceL.GetUpperBound(0)
                If ST.SurfaceL(i).X > x(n) And ST.SurfaceL(i).X < x2 Then
                    n += 1 : ReDim Preserve x(n) : ReDim Preserve y(n)
                    x(n) = ST.SurfaceL(i).X : y(n) = ST.SurfaceL(i).Y
                End If
            Next i
        ElseIf Round(x1, 4) >= Round(ST.SurfaceR(0).X, 4) Then
            For i = 0 To ST.SurfaceR.GetUpperBound(0)
                If ST.SurfaceR(i).X > x(n) And ST.SurfaceR(i).X < x2 Then
                    n += 1 : ReDim Preserve x(n) : ReDim Preserve y(n)
                    x(n) = ST.SurfaceR(i).X : y(n) = ST.SurfaceR(i).Y
                End If
            Next i
        End If
        n += 1 : ReDim Preserve x(n) : ReDim Preserve y(n) : x(n) = x2 : y(n) = y2
    End Sub

    ''' <summary>
    ''' Width over which a strip from xL to xR at elevation Zb has spread by elevation Z, as seen
    ''' from x, bounded by xLimL/xLimR. Points above Zb give 0. To the side of the strip, a point
    ''' above the spread line from the near end falls through and also returns 0. For example, with
    ''' 45 degrees, xL = 0, xR = 2, Zb = 0, x = 5 and Z = −10, the far line reaches −10, giving 15.
    ''' </summary>
    Public Function EffectiveLengthAtElevation(ByRef xL As Double, ByRef xR As Double, ByRef Zb As Double, ByRef x As Double, ByRef Z As Double _
                                                , ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double) As Double

        Dim m, Z1, Z2, x1, xt As Double

        If Z > Zb Then Return 0
        m = -Math.Tan(THETArad)
        If x >= xR Then
            Z1 = Zb + m * (x - xR)
            If Z <= Z1 Then
                xt = xL + (Zb - Z) / m
                xt = Max(xt, xLimL)
                Return x - xt
            End If
        ElseIf x <= xL Then
            Z2 = Zb - m * (x - xL)
            If Z <= Z2 Then
                xt = xR - (Zb - Z) / m
                xt = Min(xt, xLimR)
                Return xt - x
            End If
        Else
            ' Below the strip's span both edges spread outward by depth/tan. For example, width 2,
            ' depth 3 and 45 degrees give 2 + 3 + 3 = 8 before limits are applied.
            x1 = Max(xL + (Zb - Z) / m, xLimL)
            xt = xR - (Zb - Z) / m
            xt = Min(xt, xLimR)
            Return Math.Abs(x1 - xt)
        End If

    End Function

    ''' <summary>
    ''' Same as EffectiveLengthAtElevation inside the span. To the side, the far edge is instead
    ''' mirrored about the near end, independent of depth. For example, xL = 0, xR = 2 and x = 5
    ''' give x − (0 − 3) = 8.
    ''' </summary>
    Public Function EffectiveLengthAtElevationRestricted(ByRef xL As Double, ByRef xR As Double, ByRef Zb As Double, ByRef x As Double, ByRef Z As Double _
                                                    , ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double) As Double

        Dim m, Z1, Z2, x1, xt As Double

        If Z > Zb Then Return 0
        m = -Math.Tan(THETArad)
        If x >= xR Then
            Z1 = Zb + m * (x - xR)
            If Z <= Z1 Then
                xt = xL - (x - xR)
                xt = Max(xt, xLimL)
                Return x - xt
            End If
        ElseIf x <= xL Then
            Z2 = Zb - m * (x - xL)
            If Z <= Z2 Then
                xt = xR + (xL - x)
                xt = Min(xt, xLimR)
                Return xt - x
            End If
        Else
            x1 = Max(xL + (Zb - Z) / m, xLimL)
            xt = xR - (Zb - Z) / m
            xt = Min(xt, xLimR)
            Return Math.Abs(x1 - xt)
        End If
    End Function

    ''' <summary>
    ''' This function determines segment length, considering the elevation of the base providing 45+phi/2 degrees expanding affect.
    ''' </summary>
    Public Function EffectiveBaseLengthAtElevation(ByRef S As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef Z As Double _
                                            , ByRef THETArad As Double, ByRef XlimL As Double, ByRef XlimR As Double, OptLimitAt2ndProjection As Boolean, ByRef Z0rat As Double) As Double

        ' Returns 0, with Z0rat left unchanged, when the point lies above the near end or above
        ' the near spread line.
        Dim SegL As Double
        Dim m As Double = -Math.Tan(THETArad)
        Dim Zb, xL, Zprojection As Double

        ' Right of the strip, Zb is where the X2 end's spread line reaches x. Below that, the
        ' length runs back to where the X1 end's spread lies at level Zb, clipped at XlimL. Z0rat
        ' is 1 at Zb and falls to 0 at the second projection, so the intensity mixes from the X2
        ' value toward the X1 value with depth.
        If x >= S.x(1) Then

            If Z <= S.z(1, MyN) Then
                Zb = S.z(1, MyN) + m * (x - S.x(1))
                If Z <= Zb Then
                    xL = S.x(0) - (Zb - S.z(0, MyN)) / m  ' NEW Taking all the load total pressure and aplying to plate (Should be tan 45+thetas/2)
                    xL = Max(xL, XlimL)
                    If OptLimitAt2ndProjection = True Then
                        Zprojection = Zb + m * (x - xL)
                        ' When limited to the second projection, points below the line drawn from
                        ' the far edge toward x return 0.
                        If Z < Zprojection Then Exit Function
                    End If
                    Z0rat = (Z - Zprojection) / (Zb - Zprojection)
                    Return x - xL
                End If
            End If

        ElseIf x <= S.x(0) Then
            ' Mirror of the right-side case for points left of the strip, with the length clipped
            ' at XlimR.
            If Z <= S.z(0, MyN) Then
                Zb = S.z(0, MyN) - m * (x - S.x(0))
                If Z <= Zb Then
                    xL = S.x(1) + (Zb - S.z(1, MyN)) / m  ' NEW Taking all the load total pressure and aplying to plate (Should be tan 45 + thetas/2  OVERHAND IS later added to balance at kern)
                    xL = Min(xL, XlimR)
                    If OptLimitAt2ndProjection = True Then
                        Zprojection = Zb - m * (x - xL)
                        If Z < Zprojection Then Exit Function
                    End If
                    Z0rat = (Z - Zprojection) / (Zb - Zprojection)
                    Return xL - x
                End If
            End If
        Else
            If Z <= S.z(0, MyN) Then
                ' Within the plan span, the length is the width plus twice the depth below the X1
                ' end over the slope. For example, width 2, depth 3 and 45 degrees give 8. Z0rat
                ' is x's plan fraction along the strip.
                EffectiveBaseLengthAtElevation = S.x(1) - S.x(0) + Math.Abs(2.0 * (Z - S.z(0, MyN)) / m)
                Z0rat = (x - S.x(0)) / (S.x(1) - S.x(0))
            End If
        End If
    End Function

    ''' <summary>
    ''' Recasts a line load as a strip 0.5 wide, or 0.2 for unit systems above 1, centred on the
    ''' load, and sends it through the general dispatcher as a two-way load. The intensity is
    ''' Pz/width; for example, Pz = 10 over 0.5 gives 20 at both ends.
    ''' </summary>
    Public Sub LineLoad_ApplyToWallWithDistributionAngle(ByRef L As LineLoad, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection _
                                                        , ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef OptConsiderSoilPHI As Double _
                                                        , ByRef tempUserCode As General_SoilCode, ByRef OptUseElasticToSVE As Boolean _
                                                        , ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil) _
                                                        , ByRef OptDistApproach As Integer, ByRef MyWi As WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim NewL As Surcharge : NewL = New Surcharge
        Dim L_step As Double = 0.5
        If P3.GeneralInfo.UnitSystem > 1 Then L_step = 0.2

        ' Stages 0..MyN are created blank and only MyN is activated, so the temporary strip
        ' carries load in that stage alone.
        NewL.RedimStages(MyN)
        NewL.SetActive(MyN)
        NewL.X1 = L.X - L_step / 2
        NewL.X2 = L.X + L_step / 2

        ' A strip that would cross the wall line is shifted to end on it. A load beyond the right
        ' surface start whose strip would cross that point is shifted to start there. The width
        ' stays the same in both cases.
        If L.X < MyW.RES.x Then
            If NewL.X2 > MyW.RES.x Then
                NewL.X2 = MyW.RES.x : NewL.X1 = MyW.RES.x - L_step
            End If
        Else
            If L.X > ST.SurfaceR(0).X Then
                If NewL.X1 < ST.SurfaceR(0).X Then
                    NewL.X1 = ST.SurfaceR(0).X : NewL.X2 = ST.SurfaceR(0).X + L_step
                End If
            End If
        End If

        NewL.Q(MyN).qZ1 = L.Pz(MyN) / L_step
        NewL.Q(MyN).qZ2 = NewL.Qz(0, MyN)

        StripSurcharges_ApplyFromVerticalStressAndKa(NewL, MyW, ST, DS, MyN, THETAdegV, MyLF, True, OptConsiderSoilPHI, tempUserCode, OptUseElasticToSVE, MySoils, MyB, OptDistApproach, MyWi, P3)
    End Sub

    ''' <summary>
    ''' Adds vertical stress to one side's arrays along the wall line at x. LeftOrRight is −1 when
    ''' the strip's X2 end is at or left of x.
    ''' </summary>
    Public Sub StripSurcharge_ApplyToVerticalOneDirection(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef ST As Stage, ByRef DS As DesignSection _
                                              , ByRef XlimL As Double, ByRef XlimR As Double, ByRef THETAxRad1 As Double, ByRef EL() As Double _
                                              , ByRef SVLI() As Double, ByRef SVLJ() As Double, ByRef SVRI() As Double, ByRef SVRJ() As Double, ByRef LF As Double _
                                              , ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As General_SoilCode, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim m, theta, Zint(1) As Double
        Dim Indx, IndxInt, ulim As Integer
        Dim i1, i2 As Integer
        Dim Zsurf As Double
        Dim MySoil As Soil
        Dim LeftOrRight As Integer = 1

        ulim = EL.GetUpperBound(0)
        theta = THETAxRad1
        m = -Math.Tan(theta)
        If S1.x(1) <= x Then LeftOrRight = -1     ' -1= left surcharge

        ' With soil friction enabled, the angle becomes 45 degrees plus half the friction of the
        ' soil 0.1 below the near end. This happens only when that point lies below the ground
        ' surface from Y_SurfaceGeneral. FR is added to PI/4, so it is in radians.
        If OptConsiderSoilPHI <> 0 Then
            If LeftOrRight <= 0 Then
                Zsurf = Y_SurfaceGeneral(MyN, S1.x(1), DS, P3)
                If S1.z(1, MyN) - 0.1 < Zsurf Then
                    MySoil = SoilAt_XYZ_DS(MyN, S1.x(1), S1.z(1, MyN) - 0.1, DS, P3.Borings(DS.BoringIndex), P3.Soils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                    theta = PI / 4 + MySoil.FR / 2
                End If
            Else
                Zsurf = Y_SurfaceGeneral(MyN, S1.x(0), DS, P3)
                If S1.z(0, MyN) - 0.1 < Zsurf Then
                    MySoil = SoilAt_XYZ_DS(MyN, S1.x(0), S1.z(0, MyN) - 0.1, DS, P3.Borings(DS.BoringIndex), P3.Soils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                    theta = PI / 4 + MySoil.FR / 2
                End If
            End If
        End If

        ' A non-surface strip of zero width goes straight to the integration path.
        If S1.IsSurface = False Then
            If S1.x(0) = S1.x(1) Then GoTo FinishUP
        End If

        ' Fast path for a level, uniform strip whose stage surfaces are also level across its
        ' span. The full factored intensity is applied in one step between the projection lines of
        ' its near and far ends.
        If S1.z(0, MyN) = S1.z(1, MyN) Then
            If S1.Qz(0, MyN) = S1.Qz(1, MyN) Then
                If LeftOrRight <= 0 Then
                    Zint(0) = S1.z(1, MyN) + m * (x - S1.x(1))
                Else
                    Zint(0) = S1.z(0, MyN) - m * (x - S1.x(0))
                End If
                ' When the near end's projection reaches the wall line below the lowest node,
                ' nothing is applied.
                If Zint(0) < EL(ulim) Then Exit Sub
                If StageSurfacePointsAreHorizontal(ST.SurfaceL, S1.x(0), S1.x(1), S1.z(0, MyN)) = True Then
                    If StageSurfacePointsAreHorizontal(ST.SurfaceR, S1.x(0), S1.x(1), S1.z(0, MyN)) = True Then

                        Call DetermineSurchargeProjections(S1, MyN, x, theta, XlimL, XlimR, Zint, EL, i1, i2)

                        If LeftOrRight <= 0 Then
                            ApplyToSV(i1, i2, SVLI, SVLJ, S1.Qz(0, MyN) * LF)
                        Else
                            ApplyToSV(i1, i2, SVRI, SVRJ, S1.Qz(0, MyN) * LF)
                        End If
                        Exit Sub
                    End If
                End If
            End If
        End If


' Sloped, non-uniform or broken-surface strips are banded vertex by vertex instead.
FinishUP:
        If LeftOrRight <= 0 Then
            IntegrateStripSurchargeDistributionOneDIR(S1, MyN, x, XlimL, XlimR, theta, ST, DS, EL, SVLI, SVLJ, LeftOrRight, LF)
        Else
            IntegrateStripSurchargeDistributionOneDIR(S1, MyN, x, XlimL, XlimR, theta, ST, DS, EL, SVRI, SVRJ, LeftOrRight, LF)
        End If

    End Sub

    ''' <summary>
    ''' Finds the node range lying between the projections of the near end (Zint(0)) and the far end
    ''' (Zint(1)) onto the wall line. When the far end reaches past the outer limit, the far line is
    ''' replaced by the lowest node. i1 and i2 change only when Zint(0) is above the lowest node.
    ''' </summary>
    Private Sub DetermineSurchargeProjections(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef THETAxRad As Double, ByRef XlimL As Double _
                                        , ByRef XlimR As Double, ByRef Zint() As Double, ByRef EL() As Double, ByRef i1 As Integer, ByRef i2 As Integer)

        Dim ulim As Integer
        Dim m As Double = -Math.Tan(THETAxRad)
        ulim = EL.GetUpperBound(0)

        ' For example, x = 0, a strip from −3 to −1 at elevation 0, and 45 degrees give Zint(0) =
        ' −1 and Zint(1) = −3. Nodes between −1 and −3 then carry the full intensity.
        If S1.x(1) <= x Then 'x ON SURCHARGE RIGHT ARM
            Zint(0) = S1.z(1, MyN) + m * (x - S1.x(1))
            Zint(1) = S1.z(0, MyN) + m * (x - S1.x(0))
            If S1.x(0) <= XlimL Then Zint(1) = EL(ulim)
        Else
            Zint(0) = S1.z(0, MyN) - m * (x - S1.x(0))
            Zint(1) = S1.z(1, MyN) - m * (x - S1.x(1))
            If S1.x(1) >= XlimR Then Zint(1) = EL(ulim)

        End If

        ' A line at or above the top node starts at index 0. A far line at or below the lowest
        ' node ends at ulim.
        If Zint(0) > EL(ulim) Then
            If Zint(0) >= EL(0) Then
                i1 = 0
            Else
                i1 = Find_iAtEL(EL, Zint(0))
            End If
            If Zint(1) <= EL(ulim) Then
                i2 = ulim
            Else
                i2 = Find_iAtEL(EL, Zint(1))
            End If
        End If

    End Sub

    Public Sub ApplyToSV(ByRef i1 As Integer, ByRef i2 As Integer, ByRef SVI() As Double, ByRef SVJ() As Double, ByRef q As Double)

        Dim i As Integer
        SVJ(i1) += q
        For i = i1 + 1 To i2 - 1
            SVI(i) += q
            SVJ(i) += q
        Next i
        SVI(i2) += q

    End Sub

    ''' <summary>
    ''' Same face pattern as the uniform overload, with intensity linear in elevation from q1 at
    ''' EL(i1) to q2 at EL(i2). For example, q1 = 10 and q2 = 30 give an interior node halfway in
    ''' elevation 20.
    ''' </summary>
    Public Sub ApplyToSV(ByRef i1 As Integer, ByRef i2 As Integer, ByRef SVI() As Double, ByRef SVJ() As Double _
                            , ByRef q1 As Double, ByRef q2 As Double, ByRef EL() As Double)

        Dim i As Integer
        Dim m As Double = 0
        m = (q2 - q1) / (EL(i2) - EL(i1))
        SVJ(i1) += q1
        For i = i1 + 1 To i2 - 1
            SVI(i) += (q1 + m * (EL(i) - EL(i1)))
            SVJ(i) += (q1 + m * (EL(i) - EL(i1)))
        Next i
        SVI(i2) += q2
    End Sub

    ''' <summary>
    ''' Walks the strip's surface polyline and projects each vertex to the wall line along the
    ''' slope. The band between two consecutive projections gets stress that varies linearly between
    ''' those vertices' intensities. A left strip walks from X1 toward the wall and a right strip
    ''' from X2 back toward X1, so bands fill from the deepest upward.
    ''' </summary>
    Public Function IntegrateStripSurchargeDistributionOneDIR(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef xLimL As Double _
                            , ByRef xLimR As Double, ByRef THETArad As Double, ByRef ST As Stage, ByRef DS As DesignSection _
                            , ByRef EL() As Double, ByRef SVI() As Double, ByRef SVJ() As Double, ByRef MySide As Integer, ByRef LF As Double) As Double

        Dim i, iSeg, nSeg As Integer : Dim Lseg As Double
        Dim fp1 As Double = 1    ' Preference= 1 foot or 0.5 feet or 0.2 meters
        Dim seglengthMAX As Double = 10  ' In FT
        Dim nEL, i1, i2, C1, C2 As Integer
        Dim Z1, Z2, Z, X1, X2 As Double
        Dim m, q1, q2, qPs As Double
        Dim xa(1) As Double : Dim Za(1) As Double

        IntegrateStripSurchargeDistributionOneDIR = 0

        xa(0) = S1.x(0) : Za(0) = S1.z(0, MyN) : xa(1) = S1.x(1) : Za(1) = S1.z(1, MyN)
        InsertStageSurfacePoints(xa, Za, ST, S1.x(0), S1.x(1), S1.z(0, MyN), S1.z(1, MyN))

        If S1.x(0) <> S1.x(1) Then
            ' Lseg is the factored intensity gradient per unit x. For example, 100 to 200 over 10
            ' with LF 1.5 gives 15 per unit.
            Lseg = LF * (S1.Qz(1, MyN) - S1.Qz(0, MyN)) / (S1.x(1) - S1.x(0))
            fp1 = 1
            If DS.ProjectInfo.UnitSystem > 1 Then fp1 = 0.5  ' In meters
            seglengthMAX = 10  ' In FT
            nEL = EL.GetUpperBound(0)
            m = -Math.Tan(THETArad)
            If MySide <= 0 Then
                C2 = xa.GetUpperBound(0)
                ' When Path_Vector_Intesect returns True, the part of the strip beyond the cut X1
                ' is pinned to the lowest node, using the intensity interpolated at X1. Banding
                ' then continues from the first vertex past the cut.
                If Path_Vector_Intesect(xa, Za, X1, Z1, -THETArad, x, EL(nEL)) Then
                    C1 = 0
                    For i1 = 0 To C2
                        If xa(i1) >= X1 Then
                            C1 = i1 + 1 : Exit For
                        End If
                    Next i1
                    i2 = nEL : Z2 = EL(nEL) : q2 = S1.Qz(0, MyN) * LF + (X1 - S1.x(0)) * Lseg
                    i = C1 - 1 : Z = Za(i) + m * (x - xa(i)) : q1 = S1.Qz(0, MyN) * LF + (xa(i) - S1.x(0)) * Lseg
                    i1 = Find_iAtEL(EL, Z)
                    ' Only a nonempty downward range is applied. i2 and q2 then move up to this
                    ' projection, so the next band ends exactly where this one starts.
                    If i1 >= 0 And i1 < i2 Then
                        ApplyToSV(i1, i2, SVI, SVJ, q1, q2, EL)
                        iSeg = i : i2 = i1 : Z2 = Z : q2 = q1
                    End If
                Else
                    i = 0
                    ' Otherwise the walk starts at the X1 end. When Find_iAtEL returns a negative
                    ' index, the intersection from VectorSurfaceLineIntersect pins the first band
                    ' to the lowest node instead.
                    Z2 = Za(i) + m * (x - S1.x(i)) : i2 = Find_iAtEL(EL, Z2) : iSeg = 0 : q2 = S1.Qz(0, MyN) * LF
                    If i2 < 0 Then
                        Dim LineP As NODE : LineP.X = x : LineP.Y = EL(nEL) : LineP.Z = EL(nEL)
                        Dim Surface(xa.GetUpperBound(0)) As Dpoint
                        ' Build Surface
                        For i = 0 To C2
                            Surface(i).X = xa(i) : Surface(i).Y = Za(i)
                        Next i
                        Dim vlist As List(Of NODE) = VectorSurfaceLineIntersect(LineP, PI - THETArad, Surface, False)
                        If vlist.Count > 0 Then
                            i2 = nEL : q2 = S1.Qz(0, MyN) * LF + LF * (S1.Qz(1, MyN) - S1.Qz(0, MyN)) * (vlist(0).X - S1.x(0)) / (S1.x(1) - S1.x(0))

                        End If
                    End If
                End If
                ' Each remaining vertex toward the wall closes one band between its projection and
                ' the previous one.
                If iSeg < C2 Then
                    For i = iSeg To C2 - 1
                        C1 = i + 1 : Z = Za(C1) + m * (x - xa(C1)) : q1 = S1.Qz(0, MyN) * LF + (xa(C1) - S1.x(0)) * Lseg
                        i1 = Find_iAtEL(EL, Z)
                        If i1 >= 0 And i1 < i2 Then
                            ApplyToSV(i1, i2, SVI, SVJ, q1, q2, EL)
                            i2 = i1 : Z2 = Z : q2 = q1
                        End If
                    Next i
                End If
            Else
                ' Right-side mirror of the left case: the slope sign flips, and the walk starts
                ' from X2 (index 1) and moves toward X1.
                C2 = xa.GetUpperBound(0)
                If Path_Vector_Intesect(xa, Za, X1, Z1, -THETArad, x, EL(nEL)) Then
                    C1 = 0
                    For i1 = 0 To C2
                        If xa(i1) >= X1 Then
                            C1 = i1 + 1 : Exit For
                        End If
                    Next i1
                    i2 = nEL : Z2 = EL(nEL) : q2 = S1.Qz(0, MyN) * LF + (X1 - S1.x(0)) * Lseg
                    i = C1 - 1 : Z = Za(i) - m * (x - xa(i)) : q1 = S1.Qz(0, MyN) * LF + (xa(i) - S1.x(0)) * Lseg
                    i1 = Find_iAtEL(EL, Z)
                    If i1 >= 0 And i1 < i2 Then
                        ApplyToSV(i1, i2, SVI, SVJ, q1, q2, EL)
                        iSeg = i : i2 = i1
                        Z2 = Z2 : q2 = q1
                    End If
                Else
                    i = 1
                    Z2 = Za(i) - m * (x - xa(i)) : i2 = Find_iAtEL(EL, Z2) : iSeg = 1 : q2 = S1.Qz(1, MyN) * LF
                    If i2 < 0 Then
                        Dim LineP As NODE : LineP.X = x : LineP.Y = EL(nEL) : LineP.Z = EL(nEL)
                        Dim Surface(xa.GetUpperBound(0)) As Dpoint
                        ' Build Surface
                        For i = 0 To C2
                            Surface(i).X = xa(i) : Surface(i).Y = Za(i)
                        Next i
                        Dim vlist As List(Of NODE) = VectorSurfaceLineIntersect(LineP, THETArad, Surface, True)
                        If vlist.Count > 0 Then
                            i2 = nEL : q2 = S1.Qz(0, MyN) * LF + LF * (S1.Qz(1, MyN) - S1.Qz(0, MyN)) * (vlist(0).X - S1.x(0)) / (S1.x(1) - S1.x(0))

                        End If
                    End If
                End If
                ' Walks vertices back toward X1. Each band runs from the vertex's projection down
                ' to the previous band's top.
                If iSeg > 0 Then
                    For i = iSeg To 1 Step -1
                        C1 = i - 1 : Z = Za(C1) - m * (x - xa(C1)) : i1 = Find_iAtEL(EL, Z)
                        q1 = S1.Qz(0, MyN) * LF + (xa(C1) - S1.x(0)) * Lseg
                        If i1 >= 0 And i1 < i2 Then
                            ApplyToSV(i1, i2, SVI, SVJ, q1, q2, EL)
                            iSeg = C1 : i2 = i1 : Z2 = Z2 : q2 = q1
                        End If
                    Next i
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Applies a line load as a triangular lateral pressure on the wall between two elevations. Z1
    ''' comes from a line at theta and Z2 from a line at 45 + theta/2, both drawn from the load to
    ''' the wall line, or to the right surface start for loads beyond it. Loads between those two
    ''' points do nothing. theta is 90 minus the first stage's STRIP_BETA, or the soil friction at
    ''' the load when OptConsiderSoilPHI is nonzero.
    ''' </summary>
    Public Sub LineLoad_ApplyToWallWithTriangularDistribution(ByRef L As LineLoad, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection _
                                                    , ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef OptConsiderSoilPHI As Double _
                                                    , ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim theta As Double = (90 - DS.Staging(0).S(0).STRIP_BETA) * PI / 180
        Dim m, m45p_2, Z1, Z2, ZLTriang, ZTriang, Ltriang As Double
        Dim i1, i2, j, jlim As Integer
        Dim ZsurfTop As Double
        Dim FlipSides As Double = 1

        If OptConsiderSoilPHI <> 0 Then
            Dim mySOil As Soil = SoilAt_XYZ_DS(MyN, L.X, L.Z(MyN) - 0.01, DS, P3.Borings(DS.BoringIndex), P3.Soils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
            theta = mySOil.FR
        End If
        m = -Math.Tan(theta)
        m45p_2 = -Math.Tan(PI / 4 + theta / 2)

        If L.X < MyW.RES.x Then
            Z1 = L.Z(MyN) + m * (MyW.RES.x - L.X)
            Z2 = L.Z(MyN) + m45p_2 * (MyW.RES.x - L.X)
            FlipSides = -1
        ElseIf L.X > ST.SurfaceR(0).X Then
            Z1 = L.Z(MyN) - m * (ST.SurfaceR(0).X - L.X)
            Z2 = L.Z(MyN) - m45p_2 * (ST.SurfaceR(0).X - L.X)
            FlipSides = 1
        Else
            GoTo FinishUp
        End If


        If Z1 > ST.WallBottomActive Then
            ' The top is capped at the higher of the two surface elevations next to the wall. If
            ' the cap pushes Z1 to or below Z2, Z2 is moved down to keep the original triangle
            ' height. A nonpositive height exits.
            ZsurfTop = Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y) : Ltriang = Z1 - Z2
            Z1 = Min(Z1, ZsurfTop)
            If Z2 >= Z1 Then Z2 = Z1 - Ltriang
            If Ltriang <= 0 Then GoTo FinishUp
            i1 = Find_iAtEL(MyW, Z1)
            ' The bottom is clipped at the active wall bottom.
            If Z2 >= ST.WallBottomActive Then
                i2 = Find_iAtEL(MyW, Z2)
            Else
                i2 = Find_iAtEL(MyW, ST.WallBottomActive)
            End If
            ZTriang = (Z1 + Z2) / 2
            ' Left loads use the left springs and add positively, since −FlipSides = 1. Right
            ' loads use the right springs and subtract, the same sign rule as
            ' Surcharge_ApplySVE_toQ.
            If FlipSides < 0 Then
                For j = i1 To i2
                    MyW.QpresI(j, MyN) += -FlipSides * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), Z1, Z2, MyW.RES.EL(j), MyW.SpLI(j), MyN, MyWi)
                    MyW.QpresJ(j, MyN) += -FlipSides * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), Z1, Z2, MyW.RES.EL(j), MyW.SpLJ(j), MyN, MyWi)
                Next j
            Else
                For j = i1 To i2
                    MyW.QpresI(j, MyN) += -FlipSides * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), Z1, Z2, MyW.RES.EL(j), MyW.SpRI(j), MyN, MyWi)
                    MyW.QpresJ(j, MyN) += -FlipSides * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), Z1, Z2, MyW.RES.EL(j), MyW.SpRJ(j), MyN, MyWi)
                Next j
            End If
        End If

FinishUp:
    End Sub

    ''' <summary>
    ''' Triangular pressure that is zero at Z1 and Z2 and peaks at mid-height at
    ''' 2·P·sqrt(Ka)/(Z1−Z2), so its area equals P·sqrt(Ka). For example, P = 10, Ka = 0.25, Z1 = 0
    ''' and Z2 = −4 give a peak of 2.5 at −2 and 1.25 at −1. Nodes exactly at Z1 or Z2 get 0.
    ''' </summary>
    Private Function LineLoad_TrigPressSpring(ByRef P As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef MyEL As Double, ByRef SL As SoilSpring _
                                    , ByRef MyN As Integer, ByRef MyW As WallInstance) As Double

        Dim Ka, Kahk, delta, Lrat, Lratio, Psi As Double
        LineLoad_TrigPressSpring = 0
        If MyEL >= Z1 Then Exit Function
        If MyEL <= Z2 Then Exit Function

        delta = Return_ActiveWallFrictionDeltaRAD(MyW, SL.Fr(MyN))
        If delta <> 0 Then
            Ka = Coulomb_Ka(SL.Fr(MyN), PI / 2, 0.0, delta, True, True)
            Psi = Math.Sqrt(Ka)
        Else
            Ka = Rankine_Ka(SL.Fr(MyN), True)
            Psi = Math.Sqrt(Ka)
        End If

        Lrat = (2 * P * Psi) / (Z1 - Z2)

        Lratio = 0.5 * (Z1 + Z2)
        If MyEL >= Lratio Then
            Return 2 * (Z1 - MyEL) / (Z1 - Z2) * Lrat
        Else
            Return 2 * (MyEL - Z2) / (Z1 - Z2) * Lrat
        End If

    End Function


    ''' <summary>
    ''' Carries the strip down along lines at 45 + phi/2 to a level plane that meets the wall line
    ''' for left strips, or the right surface start for right strips. The total load is re-spread
    ''' over the widened width. SZ_StripLoad is then evaluated at each node from that plane to the
    ''' active wall bottom on a temporary flat stage, scaled by LF, and converted through
    ''' Surcharge_ApplySVE_toQ.
    ''' </summary>
    Public Sub StripSurcharge_ElasticToVerticalThenKa(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage _
                                             , ByRef LF As Double, ByRef DS As DesignSection, ByRef MyB As MOD_BoringClass.Boring _
                                             , ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim LFpermanent, LL As Double
        Dim Sc As Surcharge
        Dim n, i, iST, ifin As Integer
        Dim XL1, XR1, YL1, YR1, ql, qr As Double
        Dim sl, sr As Soil
        Dim qrat, xa, za, xb, zb, x, qq, SL1, SL2 As Double
        Dim jointA As Boolean
        Dim deltaP As Dpoint
        Dim lSVI(), lSVJ(), rSVI(), rSVJ() As Double
        ' Generate Elastic Solutions Instead

        If LF = 0 Then Exit Sub
        ' An inactive stage or an on-wall surcharge adds nothing. Sc is a working copy, so S1 is
        ' never altered.
        If S1.IsActive(MyN) = False Then Exit Sub
        If S1.IsOnWall Then Exit Sub

        Sc = New Surcharge : S1.Copy(Sc)
        n = MyW.RES.EL.GetUpperBound(0)
        ReDim lSVI(n) : ReDim lSVJ(n) : ReDim rSVI(n) : ReDim rSVJ(n)
        ' Get 1st ORDER INTER-EXTRAPOLATION REALTIONSHIPS WITH THE STAGE SURFACE
        sl = SoilAt_XYZ_DS(MyN, S1.x(0), S1.z(0, MyN), DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
        sr = SoilAt_XYZ_DS(MyN, S1.x(1), S1.z(1, MyN), DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
        ' For a left strip, the X2 end's line sets the plane level at the wall, and the X1 end's
        ' line meets that level further out. For example, wall x = 0, a strip from −4 to −2 at 0
        ' and phi = 0 give plane −2 spanning −6..0.
        If S1.x(1) <= MyW.RES.x Then
            YR1 = S1.z(1, MyN) - Math.Tan(PI / 4 + sr.FR / 2) * (MyW.RES.x - S1.x(1))
            XR1 = MyW.RES.x
            XL1 = S1.x(0) - (S1.z(0, MyN) - YR1) / Math.Tan(PI / 4 + sl.FR / 2)
            YL1 = YR1
            jointA = True
            deltaP.X = MyW.RES.x
        Else
            YL1 = S1.z(0, MyN) - Math.Tan(PI / 4 + sl.FR / 2) * (S1.x(0) - MyST.SurfaceR(0).X)
            XL1 = MyST.SurfaceR(0).X
            XR1 = S1.x(1) + (S1.z(1, MyN) - YL1) / Math.Tan(PI / 4 + sr.FR / 2)
            YR1 = YL1
            jointA = False
            deltaP.X = MyST.SurfaceR(0).X
        End If
        qrat = (XR1 - XL1)
        ' Nothing is applied when the transfer plane lies at or below the active wall bottom.
        If YL1 > MyST.WallBottomActive Then
            Sc.X1 = XL1 : Sc.X2 = XR1
            Sc.SetZ(0, YL1, MyN) : Sc.SetZ(1, YR1, MyN)
            ' Keeps the total load: intensity × original width / new width. For example, 90 over 2
            ' becomes 30 over 6.
            Sc.Q(MyN).qZ1 = S1.Qz(0, MyN) * (S1.x(1) - S1.x(0)) / qrat
            Sc.Q(MyN).qZ2 = S1.Qz(1, MyN) * (S1.x(1) - S1.x(0)) / qrat
            iST = Find_iAtEL(MyW, YL1) : ifin = Find_iAtEL(MyW, MyST.WallBottomActive)
            Sc.IsSurface = True
            ' MyST1 is a flat stage spanning the original stage's horizontal extents, set just
            ' above the larger of YL1 and node iST's elevation. It is passed to SZ_StripLoad in
            ' place of the real stage.
            Dim MyST1 As New Stage : ReDim MyST1.SurfaceL(1) : ReDim MyST1.SurfaceR(1)
            MyST1.SurfaceL(0).X = MyST.SurfaceL(0).X : MyST1.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            MyST1.SurfaceL(0).Y = Max(YL1, MyW.RES.EL(iST)) + 0.00001 : MyST1.SurfaceL(1).Y = MyST1.SurfaceL(0).Y
            MyST1.SurfaceR(0).Y = MyST1.SurfaceL(0).Y : MyST1.SurfaceR(1).Y = MyST1.SurfaceL(0).Y
            MyST1.SurfaceR(0).X = MyST.SurfaceR(0).X : MyST1.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X

            If jointA Then
                For i = iST To ifin
                    deltaP.Y = MyW.RES.EL(i)
                    If i = ifin Then i = i
                    lSVJ(i) = LF * SZ_StripLoad(Sc, MyN, deltaP, MyW.nPoissonJ(i), True, MyST1, MyWi, P3)
                    lSVI(i) = LF * SZ_StripLoad(Sc, MyN, deltaP, MyW.nPoissonI(i), True, MyST1, MyWi, P3)
                Next i
                lSVI(iST) = 0

            Else
                For i = iST To ifin
                    deltaP.Y = MyW.RES.EL(i)
                    rSVJ(i) = LF * SZ_StripLoad(Sc, MyN, deltaP, MyW.nPoissonJ(i), True, MyST1, MyWi, P3)
                    rSVI(i) = LF * SZ_StripLoad(Sc, MyN, deltaP, MyW.nPoissonI(i), True, MyST1, MyWi, P3)
                Next i
                rSVI(iST) = 0
            End If

            Call Surcharge_ApplySVE_toQ(MyW, MyN, MyST, lSVJ, lSVI, rSVJ, rSVI, iST, ifin, MyWi)
        End If

    End Sub

    Public Sub Surcharge_ApplySVE_toQ(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef MyST As Stage, ByRef SVL() As Double, ByRef SVLI() As Double _
                                          , ByRef SVR() As Double, ByRef SVRI() As Double, ByRef iST As Integer, ByRef n As Integer, ByRef MyWi As WallInstance)

        Dim i, nEL As Integer

        If MyST.Drive_PressureMethod = 1 Then ' For K0
            For i = iST To n ' Apply the load
                MyW.QpresI(i, MyN) += SurchargeOnSpringFromKoSV(MyW.SpLI(i), MyN, SVLI(i), MyWi)
                MyW.QpresJ(i, MyN) += SurchargeOnSpringFromKoSV(MyW.SpLJ(i), MyN, SVL(i), MyWi)

                MyW.QpresI(i, MyN) += -SurchargeOnSpringFromKoSV(MyW.SpRI(i), MyN, SVRI(i), MyWi)
                MyW.QpresJ(i, MyN) += -SurchargeOnSpringFromKoSV(MyW.SpRJ(i), MyN, SVR(i), MyWi)

            Next i
        ElseIf MyST.Drive_PressureMethod = 8 Then ' case of Non-Limit
            For i = iST To n ' Apply the load
                MyW.QpresI(i, MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLI(i), MyN, SVLI(i), MyWi, MyST)
                MyW.QpresJ(i, MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLJ(i), MyN, SVL(i), MyWi, MyST)

                MyW.QpresI(i, MyN) += -SurchargeOnSpringFromKaKoSV(MyW.SpRI(i), MyN, SVRI(i), MyWi, MyST)
                MyW.QpresJ(i, MyN) += -SurchargeOnSpringFromKaKoSV(MyW.SpRJ(i), MyN, SVR(i), MyWi, MyST)

            Next i
        Else  ' For Any other case
            For i = iST To n ' Apply the load
                MyW.QpresI(i, MyN) += SurchargeOnSpringFromKaSV(MyW.SpLI(i), MyN, SVLI(i), MyWi)
                MyW.QpresJ(i, MyN) += SurchargeOnSpringFromKaSV(MyW.SpLJ(i), MyN, SVL(i), MyWi)

                MyW.QpresI(i, MyN) += -SurchargeOnSpringFromKaSV(MyW.SpRI(i), MyN, SVRI(i), MyWi)
                MyW.QpresJ(i, MyN) += -SurchargeOnSpringFromKaSV(MyW.SpRJ(i), MyN, SVR(i), MyWi)

            Next i
        End If
    End Sub

    Public Sub SurchargeApplyLateralFromVertical(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage _
                                                  , ByRef SVLI() As Double, ByRef SVLJ() As Double, ByRef SVRI() As Double, ByRef SVRJ() As Double _
                                                  , ByRef MyWi As WallInstance)

        Dim n As Integer
        n = MyW.RES.EL.GetUpperBound(0)
        Call Surcharge_ApplySVE_toQ(MyW, MyN, ST, SVLJ, SVLI, SVRJ, SVRI, 0, n, MyWi)

    End Sub

#Region "Design Code Load Calculation Strip Surcharge Applications based on CIRIA SP95 1993"

    ''' <summary>
    ''' Takes the strip's near end: X2 for strips left of the wall line, X1 for strips to its right.
    ''' From it come the end's elevation and intensity, its distance to the wall line or right
    ''' surface start, and the soil friction just below it. The Footing helpers turn these into
    ''' depths Fa and fb and a stress Q. CIRIA_SetSVinc writes that stress into the side's arrays
    ''' between Za − Fa and Za − fb, and the arrays are then converted to lateral pressure.
    ''' </summary>
    Public Sub StripSurcharge_CiriaSP95_1993_MEthod(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef ST As Stage _
                  , ByRef S As Surcharge, ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of MODsoils.Soil) _
                  , ByRef LF As Double, ByRef MyWi As WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim XLa, Za, XRa, Zb, LrangeUnreduced, XleftA, XrightA, qAboveGround As Double
        Dim QstripSide1, QstripSide2, deltaX, Xrange, qa, Fr As Double
        Dim i1 As Integer = 1
        Dim sl As Soil
        Dim dLimit As Double
        Dim myF As Footing
        Dim Za1, Zb1, PassiveSolidsPress As Double
        Dim SVL1(), SVL2(), SVR1(), SVR2() As Double
        Dim DD As Double
        With S
            XLa = .x(1) : Za = .z(1, MyN) : Zb = .z(0, MyN) : QstripSide2 = .Qz(1, MyN) : QstripSide1 = .Qz(0, MyN)
            qa = .Qz(1, MyN) : Xrange = Abs(.x(1) - .x(0))
            ' for Loads on the left side
            i1 = -1 : DD = MyW.RES.x
            ' Strips starting right of the wall line swap near and far ends, measure from the
            ' right surface start, and set i1 = 1 so the right arrays receive the stress.
            If .x(0) > MyW.RES.x Then XLa = .x(0) : Za = .z(0, MyN) : Zb = .z(1, MyN) : qa = .Qz(0, MyN) : DD = ST.SurfaceR(0).X : i1 = 1 : QstripSide1 = .Qz(1, MyN) : QstripSide2 = .Qz(0, MyN)
        End With
        LrangeUnreduced = Abs(DD - XLa)
        sl = DS.SoilAt_XYZ_DS(MyN, XLa, Za - 0.01, MySoils, tempUserCode, True, False, False, P3.Slabs, P3.Borings, P3)
        myF = New Footing(False)
        Dim Fa As Double = myF.CIRIA_METHOD_depthA(LrangeUnreduced, sl.FR)
        ' When the end elevations differ, the plan width shrinks by (far minus near elevation)
        ' times cos(45 degrees + phi/2). The width is kept at 0.1 or more.
        If Zb <> Za Then
            Dim Zincrease As Double = Zb - Za
            Xrange -= Zincrease * Cos(0.25 * PI + sl.FR / 2)
            Xrange = Max(Xrange, 0.1)
        End If
        Dim fb As Double = myF.CIRIA_METHOD_depthCD(LrangeUnreduced, Xrange, sl.FR)
        Dim Q As Double = myF.CIRIA_Pn_Footing_Svo(qa, LrangeUnreduced, Xrange, Fa, fb, sl.FR)
        If LF <> 1 Then Q *= LF
        Call DS.GroundElev(MyN, i1)
        Za1 = Za - Fa : Zb1 = Za - fb
        ReDim SVL1(MyW.RES.EL.GetUpperBound(0)) : ReDim SVL2(MyW.RES.EL.GetUpperBound(0)) : ReDim SVR1(MyW.RES.EL.GetUpperBound(0)) : ReDim SVR2(MyW.RES.EL.GetUpperBound(0)) ' Redim the lateral pressures.
        ' Unequal end intensities pass both values. Equal intensities use the uniform overload.
        If Not QstripSide2 = QstripSide1 Then
            If i1 <= 0 Then
                Call myF.CIRIA_SetSVinc(MyW, SVL1, SVL2, Za1, Zb1, Q, QstripSide2, QstripSide1)
            Else
                Call myF.CIRIA_SetSVinc(MyW, SVR1, SVR2, Za1, Zb1, Q, QstripSide2, QstripSide1)
            End If
        Else
            If i1 <= 0 Then
                Call myF.CIRIA_SetSVinc(MyW, SVL1, SVL2, Za1, Zb1, Q)
            Else
                Call myF.CIRIA_SetSVinc(MyW, SVR1, SVR2, Za1, Zb1, Q)
            End If
        End If
        Call SurchargeApplyLateralFromVertical(MyW, MyN, ST, SVL1, SVL2, SVR1, SVR2, MyWi)
    End Sub
#End Region

End Module
