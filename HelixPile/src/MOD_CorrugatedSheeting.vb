''' <summary>
''' Describes a corrugated steel sheeting section: its geometry, skin and bolt data, section
''' properties per unit length and how flexure strength is chosen. A section comes from a
''' tab-delimited catalogue through GetFromDB, which fills the fields and the bolt, then calls
''' ModifyUnits when the file's unit system differs from the caller's. WriteToXML and ReadXML save
''' and restore the fields by element name, and Clone copies them. GenerateTable lays the data out
''' as a grid of strings for display. Any new field has to be added by hand to Clone, WriteToXML,
''' ReadXML and ModifyUnits, or it will be lost on copy or save, or left unconverted.
''' </summary>
Module MOD_CorrugatedSheeting
    Public Class CorrugatedSheeting
        Public Name As String
        Public Manufacturer As String
        Public TAG As String
        Public b As Double 'major width of corrugated 
        Public L As Double 'minor width of corrugated section
        Public h As Double 'depth of flange
        Public GAGE As String
        Public tSkin As Double 'thickness of skin
        Public SideFlangeH As Double
        Public EndFlangeH As Double
        ''' <summary>
        ''' Each section creates its own bolt here; Clone, the XML methods and ModifyUnits pass
        ''' through to it.
        ''' </summary>
        Public MyBolt As New Bolt
        Public BoltOpenH As Double 'opening required for the bolt head
        Public BoltOpenV As Double 'opening required for the bolt head
        Public Sbolt As Double 'spacing between bolts
        Public BoltDist As Double 'distance between the bolts in a transverse direction
        Public FySkin As Double 'yield strength of the corrugated thin steel
        Public Fu As Double 'Min ultimate tensile strength of the corrugated thin steel
        Public E As Double
        ''' <summary>
        ''' Holds one of the two Type constants below; GetTypeDescribe turns it into "2L" or "4L",
        ''' and any other value shows as a blank.
        ''' </summary>
        Public Type As Integer = TYPE_2FLANGE
        Public Const Type_4FLANGE As Integer = 1
        Public Const TYPE_2FLANGE As Integer = 0
        ''' <summary>
        ''' Picks which row of moment data GenerateTable shows; GetFromDB never sets it, so
        ''' catalogue sections keep MomentCalc_Calc.
        ''' </summary>
        Public MomentCalcType As Integer = MomentCalc_Calc
        Public Const MomentCalc_Calc As Integer = 0 't-> automatic calculation of flexure strength
        Public Const MomentCalc_Sxx As Integer = 1 't-> infulenced by RSB = section modulus by percent effective
        Public Const MomentCalc_User As Integer = 2 't-> manual entry
        ''' <summary>
        ''' Ratio of effective area to gross area times 100; GetFromDB derives it from the
        ''' catalogue.
        ''' </summary>
        Public PercentEffective As Double = 100
        ''' <summary>
        ''' A, Ixx, Sxx, McapULT and McapALL are per unit length: ModifyUnits divides their factors
        ''' by u.L and GenerateTable labels them with a "/length" unit.
        ''' </summary>
        Public A As Double 'area
        Public Ixx As Double 'moment of inertia
        Public Sxx As Double 'section modulus
        Public rx As Double 'radius of gyration
        Public McapULT As Double 'moment capacity - ultimate
        Public McapALL As Double 'moment capacity - allowable
        Public xNA As Double 'neutral axis eccentricity

        Public Function Clone() As CorrugatedSheeting
            ' Copies every field, and takes the bolt from MyBolt.Clone, so the copy does not share
            ' this section's bolt reference.
            Dim X As New CorrugatedSheeting With {.Name = Me.Name, .TAG = Me.TAG, .b = Me.b, .h = Me.h, .L = Me.L, .tSkin = Me.tSkin, .SideFlangeH = Me.SideFlangeH,
                .EndFlangeH = Me.EndFlangeH, .BoltOpenH = Me.BoltOpenH, .BoltOpenV = Me.BoltOpenV, .xNA = Me.xNA, .MyBolt = Me.MyBolt.Clone, .Sbolt = Me.Sbolt,
                .Manufacturer = Me.Manufacturer, .BoltDist = Me.BoltDist, .FySkin = Me.FySkin, .Fu = Me.Fu, .Type = Me.Type, .E = Me.E,
                .MomentCalcType = Me.MomentCalcType, .PercentEffective = Me.PercentEffective, .A = Me.A, .Ixx = Me.Ixx, .Sxx = Me.Sxx, .rx = Me.rx,
                .McapULT = Me.McapULT, .McapALL = Me.McapALL, .GAGE = Me.GAGE}

            Return X
        End Function
        ''' <summary>
        ''' Writes one element named GENNAME (default "CorrugatedSheeting") with an ID attribute and
        ''' one child element per field. Numbers become text by implicit conversion, so they read
        ''' back correctly only under the same number format.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "CorrugatedSheeting")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Manufacturer", Manufacturer)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("b", b)
            w.WriteElementString("L", L)
            w.WriteElementString("h", h)
            w.WriteElementString("E", E)
            w.WriteElementString("tSkin", tSkin)
            w.WriteElementString("BoltOpenH", BoltOpenH)
            w.WriteElementString("BoltOpenV", BoltOpenV)
            w.WriteElementString("xNA", xNA)
            w.WriteElementString("SideFlangeH", SideFlangeH)
            w.WriteElementString("EndFlangeH", EndFlangeH)
            ' The bolt is written as a nested element named "SteelBolt", and that name must match
            ' the case in ReadXML that hands the node back to the bolt.
            MyBolt.WriteToXML(w, "BLT", "SteelBolt")
            w.WriteElementString("Sbolt", Sbolt)
            w.WriteElementString("BoltDist", BoltDist)
            w.WriteElementString("FySkin", FySkin)
            w.WriteElementString("Fu", Fu)
            w.WriteElementString("Type", Type)
            w.WriteElementString("MomentCalcType", MomentCalcType)
            w.WriteElementString("PercentEffective", PercentEffective)
            w.WriteElementString("A", A)
            w.WriteElementString("Ixx", Ixx)
            w.WriteElementString("Sxx", Sxx)
            w.WriteElementString("rx", rx)
            w.WriteElementString("McapULT", McapULT)
            w.WriteElementString("McapALL", McapALL)
            w.WriteElementString("GAGE", GAGE)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Walks the child nodes and assigns by element name. Unknown names are ignored, and
        ''' missing elements leave the current values as they are. Numeric fields convert InnerText
        ''' implicitly, so text that is not a number throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each nd As Xml.XmlNode In wn
                Select Case nd.LocalName
                    Case "Name" : Name = nd.InnerText
                    Case "TAG" : TAG = nd.InnerText
                    Case "Manufacturer" : Manufacturer = nd.InnerText
                    Case "b" : b = nd.InnerText
                    Case "L" : L = nd.InnerText
                    Case "h" : h = nd.InnerText
                    Case "E" : E = nd.InnerText
                    Case "tSkin" : tSkin = nd.InnerText
                    Case "BoltOpenH" : BoltOpenH = nd.InnerText
                    Case "BoltOpenV" : BoltOpenV = nd.InnerText
                    Case "SideFlangeH" : SideFlangeH = nd.InnerText
                    Case "EndFlangeH" : EndFlangeH = nd.InnerText
                    Case "xNA" : xNA = nd.InnerText
                    ' The whole node goes to the bolt, which reads its own children.
                    Case "SteelBolt" : MyBolt.ReadFromXML(nd)
                    Case "Sbolt" : Sbolt = nd.InnerText
                    Case "BoltDist" : BoltDist = nd.InnerText
                    Case "FySkin" : FySkin = nd.InnerText
                    Case "Fu" : Fu = nd.InnerText
                    Case "Type" : Type = nd.InnerText
                    Case "MomentCalcType" : MomentCalcType = nd.InnerText
                    Case "PercentEffective" : PercentEffective = nd.InnerText
                    Case "A" : A = nd.InnerText
                    Case "Ixx" : Ixx = nd.InnerText
                    Case "Sxx" : Sxx = nd.InnerText
                    Case "rx" : rx = nd.InnerText
                    Case "McapULT" : McapULT = nd.InnerText
                    Case "McapALL" : McapALL = nd.InnerText
                    Case "GAGE" : GAGE = nd.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Scales the fields by the factors in u. Lengths use u.D and stresses use u.fc. Per-length
        ''' properties use their own factor divided by u.L, so with u.A = 4 and u.L = 2 an area of 3
        ''' becomes 6. The bolt is converted through its own ModifyUnits.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByVal DoRound As Boolean)
            b *= u.D
            h *= u.D
            L *= u.D
            tSkin *= u.D
            SideFlangeH *= u.D
            EndFlangeH *= u.D
            BoltOpenH *= u.D
            BoltOpenV *= u.D
            xNA *= u.D
            MyBolt.ModifyUnits(u, DoRound)
            Sbolt *= u.D
            BoltDist *= u.D
            FySkin *= u.fc
            Fu *= u.fc
            E *= u.fc
            A *= u.A / u.L
            Ixx *= u.I / u.L
            Sxx *= u.Sx / u.L
            rx *= u.D
            McapULT *= u.M / u.L
            McapALL *= u.M / u.L
            ' Lengths and section properties round to one more decimal than the unit's setting,
            ' for example rD = 2 rounds b to 3 places. Stresses round to exactly u.rfc places.
            If DoRound Then
                b = Math.Round(b, u.rD + 1)
                h = Math.Round(h, u.rD + 1)
                L = Math.Round(L, u.rD + 1)
                tSkin = Math.Round(tSkin, u.rD + 1)
                SideFlangeH = Math.Round(SideFlangeH, u.rD + 1)
                EndFlangeH = Math.Round(EndFlangeH, u.rD + 1)
                BoltOpenH = Math.Round(BoltOpenH, u.rD + 1)
                BoltOpenV = Math.Round(BoltOpenV, u.rD + 1)
                xNA = Math.Round(xNA, u.rD + 1)
                Sbolt = Math.Round(Sbolt, u.rD + 1)
                BoltDist = Math.Round(BoltDist, u.rD + 1)
                FySkin = Math.Round(FySkin, u.rfc)
                Fu = Math.Round(Fu, u.rfc)
                E = Math.Round(E, u.rfc)
                A = Math.Round(A, u.rA + 1)
                Ixx = Math.Round(Ixx, u.rI + 1)
                Sxx = Math.Round(Sxx, u.rSx + 1)
                rx = Math.Round(rx, u.rD + 1)
                McapULT = Math.Round(McapULT, u.rM + 1)
                McapALL = Math.Round(McapALL, u.rM + 1)
            End If
        End Sub
        ''' <summary>
        ''' Uses the default catalogue path under ModMain.ParentDirectory.
        ''' </summary>
        Public Shared Function UpdateSectionListFromFile() As List(Of String)
            Dim fname As String = ModMain.ParentDirectory & "TXTdata\CorrugatedSheeting.txt"
            Return UpdateSectionListFromFile(fname)
        End Function
        ''' <summary>
        ''' Returns the first column of each data row, in file order, to fill a selection list.
        ''' </summary>
        Public Shared Function UpdateSectionListFromFile(ByRef fname As String) As List(Of String)
            Dim Lista As New List(Of String)
            Try
                Using sr As New System.IO.StreamReader(fname)
                    ' The first line is a header and is skipped.
                    sr.ReadLine()
                    While Not sr.EndOfStream
                        Dim d As String() = sr.ReadLine.Split(vbTab)
                        ' Keeps only rows with at least two tab-separated columns, so blank or
                        ' single-field lines add no entry.
                        If d.GetUpperBound(0) > 0 Then
                            Lista.Add(d(0))
                        End If
                    End While
                    sr.Close()
                End Using
            Catch ex As Exception
                ' On a read error the message is shown and the list collected so far is returned,
                ' possibly empty.
                MsgBox(fname & vbNewLine & ex.ToString, vbOKOnly, "Error loading data")
            End Try
            Return Lista
        End Function
        ''' <summary>
        ''' Looks up a section in the default catalogue and converts it to unit system MyU.
        ''' </summary>
        Public Shared Function GetFromDB(ByRef SECTION_TO_MATCH As String, ByRef MyU As Integer) As CorrugatedSheeting
            Dim fname As String = ModMain.ParentDirectory & "TXTdata\CorrugatedSheeting.txt"
            Return GetFromDB(fname, SECTION_TO_MATCH, MyU)
        End Function
        ''' <summary>
        ''' Returns the first row whose first column matches SECTION_TO_MATCH, ignoring case.
        ''' Returns Nothing if no row matches or if any error occurs, because the exception is
        ''' caught and discarded. Columns are read by fixed position, so the catalogue's column
        ''' order must stay as read here.
        ''' </summary>
        Public Shared Function GetFromDB(ByRef fname As String, ByRef SECTION_TO_MATCH As String, ByRef MyU As Integer) As CorrugatedSheeting
            Try
                Using sr As New System.IO.StreamReader(fname)
                    sr.ReadLine()
                    While Not sr.EndOfStream
                        Dim d As String() = sr.ReadLine.Split(vbTab)
                        If d IsNot Nothing AndAlso d.GetUpperBound(0) > 0 AndAlso d(0).ToUpper = SECTION_TO_MATCH.ToUpper Then
                            Dim S As New CorrugatedSheeting
                            S.Name = d(0)
                            S.Manufacturer = d(1)
                            S.Type = d(2)
                            Dim U0 As Integer
                            ' Column 3 gives the unit system the row's values are stored in; it is
                            ' compared with MyU below.
                            U0 = d(3)
                            S.b = d(4)
                            S.L = d(5)
                            S.GAGE = d(6)
                            S.tSkin = d(7)
                            S.xNA = d(8)
                            S.EndFlangeH = d(9)
                            S.SideFlangeH = d(10)
                            ' Depth h is taken as the side flange height.
                            S.h = S.SideFlangeH
                            S.A = d(11)
                            Dim AEff As Double = d(12)
                            ' With A = 0.8 and an effective area of 0.6 this gives 75. An A of 0
                            ' gives Infinity or NaN instead of an exception, because this is
                            ' Double division.
                            S.PercentEffective = Math.Round(AEff / S.A * 100, 3)
                            S.Ixx = d(13)
                            S.rx = d(14)
                            S.BoltDist = d(16)
                            S.BoltOpenH = d(17)
                            S.BoltOpenV = d(18)
                            ' Column 19 supplies both the bolt name and its diameter, so it must
                            ' hold a number.
                            S.MyBolt.Name = d(19)
                            S.MyBolt.Diam = d(19)
                            ' Only "A307" and "A449" set ASTM_Type; any other text leaves the
                            ' bolt's existing value.
                            Select Case d(20)
                                Case "A307" : S.MyBolt.ASTM_Type = 6
                                Case "A449" : S.MyBolt.ASTM_Type = 7
                            End Select
                            S.MyBolt.Fu = d(21)
                            ' Bolt yield is taken as 75 % of Fu, except that type 7 overrides it
                            ' with a fixed 92.0.
                            S.MyBolt.Fy = S.MyBolt.Fu * 0.75
                            Select Case S.MyBolt.ASTM_Type
                                Case 7 : S.MyBolt.Fy = 92.0R
                            End Select
                            ' Gross bolt area from the diameter: d = 0.75 gives about 0.4418. Head
                            ' diameter is 1.5 d and head thickness a fixed 1/2. All of these are
                            ' set in the file's units and are converted with the bolt below.
                            S.MyBolt.Ast = Math.PI / 4 * S.MyBolt.Diam ^ 2
                            S.MyBolt.HeadDiam = 1.5 * S.MyBolt.Diam
                            S.MyBolt.HeadThick = 1 / 2
                            S.FySkin = d(23)
                            S.Fu = d(24)
                            S.Sxx = d(25)
                            S.E = d(26)
                            S.Sbolt = d(27)
                            ' Converts only when the units differ, rounding as it does so, after
                            ' every field and bolt value has been filled.
                            If MyU <> U0 Then
                                Dim u As New ModMain.UnitConversion
                                u = ModMain.DetermineUnitConvertor(U0, MyU)
                                S.ModifyUnits(u, True)
                            End If
                            Return S
                        End If
                    End While
                    sr.Close()
                End Using
            Catch ex As Exception

            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns a 9 by 9 grid indexed (column, row). Rows come in three groups of three:
        ''' heading, unit and value. Numbers become strings by implicit conversion, rounded to the
        ''' project's settings in MyI.
        ''' </summary>
        Public Function GenerateTable(ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)
            Dim TBL_temp(8, 8) As String
            TBL_temp(0, 0) = "Section"
            TBL_temp(1, 0) = "Manufacturer"
            TBL_temp(2, 0) = "Type"
            TBL_temp(3, 0) = "Gage"
            TBL_temp(4, 0) = "Fy.skin"
            TBL_temp(5, 0) = "Fu"
            TBL_temp(6, 0) = "b"
            TBL_temp(7, 0) = "L"
            TBL_temp(8, 0) = "h"
            Dim Ri As Integer = 0
            Ri += 1
            TBL_temp(0, Ri) = "Name"
            TBL_temp(1, Ri) = "Man."
            TBL_temp(2, Ri) = "Flange"
            TBL_temp(3, Ri) = " "
            TBL_temp(4, Ri) = MyI.UnitFy
            TBL_temp(5, Ri) = MyI.UnitFy
            TBL_temp(6, Ri) = MyI.UnitD
            TBL_temp(7, Ri) = MyI.UnitD
            TBL_temp(8, Ri) = MyI.UnitD
            Ri += 1
            TBL_temp(0, Ri) = Name
            TBL_temp(1, Ri) = Manufacturer
            TBL_temp(2, Ri) = GetTypeDescribe()
            TBL_temp(3, Ri) = GAGE
            TBL_temp(4, Ri) = Math.Round(FySkin, MyI.RoundF)
            TBL_temp(5, Ri) = Math.Round(Fu, MyI.RoundF)
            TBL_temp(6, Ri) = Math.Round(b, MyI.RoundDX)
            TBL_temp(7, Ri) = Math.Round(L, MyI.RoundDX)
            TBL_temp(8, Ri) = Math.Round(h, MyI.RoundDX)
            Ri += 1
            TBL_temp(0, Ri) = "t.skin"
            TBL_temp(1, Ri) = "Side FL.h"
            TBL_temp(2, Ri) = "End FL.h"
            TBL_temp(3, Ri) = "Bolt"
            TBL_temp(4, Ri) = "Bolt.d"
            TBL_temp(5, Ri) = "B.open.h"
            TBL_temp(6, Ri) = "B.open.v"
            TBL_temp(7, Ri) = "Bolt s"
            TBL_temp(8, Ri) = "E"
            Ri += 1
            TBL_temp(0, Ri) = MyI.UnitD
            TBL_temp(1, Ri) = MyI.UnitD
            TBL_temp(2, Ri) = MyI.UnitD
            TBL_temp(3, Ri) = "Name"
            TBL_temp(4, Ri) = MyI.UnitD
            TBL_temp(5, Ri) = MyI.UnitD
            TBL_temp(6, Ri) = MyI.UnitD
            TBL_temp(7, Ri) = MyI.UnitD
            TBL_temp(8, Ri) = MyI.UnitFy
            Ri += 1
            TBL_temp(0, Ri) = Math.Round(tSkin, MyI.RoundDX)
            TBL_temp(1, Ri) = Math.Round(SideFlangeH, MyI.RoundDX)
            TBL_temp(2, Ri) = Math.Round(EndFlangeH, MyI.RoundDX)
            TBL_temp(3, Ri) = MyBolt.Name
            TBL_temp(4, Ri) = Math.Round(MyBolt.Diam, MyI.RoundDX + 1)
            TBL_temp(5, Ri) = Math.Round(BoltOpenH, MyI.RoundDX)
            TBL_temp(6, Ri) = Math.Round(BoltOpenV, MyI.RoundDX)
            TBL_temp(7, Ri) = Math.Round(Sbolt, MyI.RoundDX)
            TBL_temp(8, Ri) = Math.Round(E, MyI.RoundF + 1)
            Ri += 1
            TBL_temp(0, Ri) = "Moment"
            TBL_temp(1, Ri) = "Percent"
            TBL_temp(2, Ri) = "A"
            TBL_temp(3, Ri) = "Ixx"
            TBL_temp(4, Ri) = "Sxx"
            TBL_temp(5, Ri) = "rx"
            TBL_temp(6, Ri) = "xNA"
            TBL_temp(7, Ri) = "McapALL"
            TBL_temp(8, Ri) = "McapULT"
            Ri += 1
            TBL_temp(0, Ri) = "Capacity"
            TBL_temp(1, Ri) = "Effect."
            TBL_temp(2, Ri) = MyI.UnitA & "/" & MyI.UnitL
            TBL_temp(3, Ri) = MyI.UnitI & "/" & MyI.UnitL
            TBL_temp(4, Ri) = MyI.UnitSxx & "/" & MyI.UnitL
            TBL_temp(5, Ri) = MyI.UnitD
            TBL_temp(6, Ri) = MyI.UnitD
            TBL_temp(7, Ri) = MyI.UnitM & "/" & MyI.UnitL
            TBL_temp(8, Ri) = MyI.UnitM & "/" & MyI.UnitL
            Ri += 1
            ' The last row depends on MomentCalcType. Calc shows "N/A" for Sxx, rx and both
            ' capacities. Sxx shows Sxx and rx. User shows the entered capacities. Any other value
            ' leaves those cells and column 0 empty.
            TBL_temp(1, Ri) = Math.Round(PercentEffective, 3)
            TBL_temp(2, Ri) = Math.Round(A, MyI.RoundA)
            TBL_temp(3, Ri) = Math.Round(Ixx, MyI.RoundIX)
            TBL_temp(6, Ri) = Math.Round(xNA, MyI.RoundDX + 1)
            Select Case MomentCalcType
                Case MomentCalc_Calc : TBL_temp(0, Ri) = "Calc." : TBL_temp(4, Ri) = "N/A" : TBL_temp(5, Ri) = "N/A" : TBL_temp(7, Ri) = "N/A" : TBL_temp(8, Ri) = "N/A"
                Case MomentCalc_Sxx : TBL_temp(0, Ri) = "Sxx" : TBL_temp(4, Ri) = Math.Round(Sxx, MyI.RoundSX) : TBL_temp(5, Ri) = Math.Round(rx, MyI.RoundDX + 1) : TBL_temp(7, Ri) = "N/A" : TBL_temp(8, Ri) = "N/A"
                Case MomentCalc_User : TBL_temp(0, Ri) = "User" : TBL_temp(4, Ri) = "N/A" : TBL_temp(5, Ri) = "N/A" : TBL_temp(7, Ri) = Math.Round(McapALL, MyI.RoundM) : TBL_temp(8, Ri) = Math.Round(McapULT, MyI.RoundM)
            End Select
            Return TBL_temp
        End Function
        ''' <summary>
        ''' Gives the short label used in the table's Type column.
        ''' </summary>
        Public Function GetTypeDescribe() As String
            Select Case Type
                Case TYPE_2FLANGE : Return "2L"
                Case Type_4FLANGE : Return "4L"
                Case Else : Return " "
            End Select
        End Function

    End Class

End Module
