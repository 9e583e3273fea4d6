' Holds the project's expense records and crew definitions, and turns crew data into costs.
' GeneralExpense and Expense save to an XmlWriter and load from XmlNode children, matching
' elements by local name so unknown elements are skipped. The crew structures nest as
' ConstructionTeam, GeneralCrew, SubCrew, Crew, and the cost routines index them by general-crew
' and sub-crew number. SubCrewAverageCost supplies production-weighted unit costs that
' Pass_SelectedCrews_ToBasicCost stores into a COST record. Charge_Downtime prices idle weekdays,
' and Charge_TiebackDownTime adds that charge to a stage's tieback installation cost.
Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraEditors.Filtering.Templates

Partial Module MOD_ProjectManagement

#Region "Classes and Structures"
    Public Class GeneralExpense
        Public EXP As New List(Of Expense)

        ''' <summary>
        ''' Writes one wrapper element named GENNAME with ID "list", then one GeneralExpense child
        ''' per entry whose ID is its zero-based position (0, 1, 2 ...); ReadXMLlist expects to be
        ''' handed this wrapper node.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef exp As List(Of GeneralExpense))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")

            Dim i As Integer = -1
            For Each e As GeneralExpense In exp
                i += 1
                e.WriteToXML(w, "GeneralExpense", i)
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes this group as a GENNAME element holding one Expense element per record, in list
        ''' order; the caller supplies the group's ID.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            Dim i As Integer = -1
            For Each e As Expense In Me.EXP
                e.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Rebuilds EXP from the node's children. The list is emptied first so repeated loads don't
        ''' append duplicates, and only children named Expense are used; no ID is read, so document
        ''' position decides order.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wn As Xml.XmlNode)
            Me.EXP.Clear()

            For Each x As Xml.XmlNode In wn.ChildNodes
                Select Case x.LocalName
                    Case "Expense"
                        Dim ex As New Expense
                        ex.ReadFromXML(x)
                        EXP.Add(ex)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Counterpart of WriteXMLlist: empties exp and adds one GeneralExpense per child named
        ''' GeneralExpense, in document order; a node with no such children leaves exp empty.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNode, ByRef exp As List(Of GeneralExpense))
            exp.Clear()
            For Each x As Xml.XmlNode In wn.ChildNodes
                Select Case x.LocalName
                    Case "GeneralExpense"
                        Dim e As New GeneralExpense
                        e.ReadFromXML(x)
                        exp.Add(e)
                End Select
            Next
        End Sub
    End Class

    Public Class Expense
        Public OrderNo As String
        Public Name As String
        Public Edate As Date
        Public Type As String        'Activity to which the expense is attributed
        Public Quantity As String    'Quantity of the expense in current unit
        Public Unit As String        'unit of quantity for this expense
        Public Cost As Double        'recorded cost for the purchase the expense record
        Public Contact As String
        Public ContactCompany As String
        Public ContactTel As String
        Public ContactEmail As String

        ''' <summary>
        ''' Field-by-field copy; every field is a String, Date or Double, so the copy can be edited
        ''' without touching the original.
        ''' </summary>
        Public Function Clone() As Expense
            Return New Expense() With {.OrderNo = Me.OrderNo, .Name = Me.Name,
                .Edate = Me.Edate, .Type = Me.Type, .Quantity = Me.Quantity, .Unit = Me.Unit, .Cost = Me.Cost,
                .Contact = Me.Contact, .ContactCompany = Me.ContactCompany, .ContactTel = Me.ContactTel, .ContactEmail = Me.ContactEmail}
        End Function

        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("Expense")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("OrderNo", OrderNo)
            w.WriteElementString("Name", Name)
            ' Date and Double values become element text by implicit conversion; ReadFromXML has
            ' to parse that text back, so a format change here affects loading.
            w.WriteElementString("Edate", Edate)
            w.WriteElementString("Type", Type)
            w.WriteElementString("Quantity", Quantity)
            w.WriteElementString("Unit", Unit)
            w.WriteElementString("Cost", Cost)
            w.WriteElementString("Contact", Contact)
            w.WriteElementString("ContactCompany", ContactCompany)
            w.WriteElementString("ContactTel", ContactTel)
            w.WriteElementString("ContactEmail", ContactEmail)

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Sets fields from child elements by name. Nothing is reset first, so a field with no
        ''' matching element keeps its current value.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wn As Xml.XmlNode)
            For Each x As Xml.XmlNode In wn
                Select Case x.LocalName
                    Case "OrderNo"
                        Me.OrderNo = x.InnerText
                    Case "Name"
                        Me.Name = x.InnerText
                    Case "Edate"
                        Dim culture = System.Globalization.CultureInfo.CurrentCulture
                        Dim s = x.InnerText    'convert loaded date (assume saved with US format)
                        Me.Edate = ConvertToDateUS(s)
                    Case "Type"
                        Me.Type = x.InnerText
                    Case "Quantity"
                        Me.Quantity = x.InnerText
                    Case "Unit"
                        Me.Unit = x.InnerText
                    Case "Cost"
                        ' Implicit text-to-Double conversion; text that isn't a number raises a
                        ' cast exception and stops the load.
                        Me.Cost = x.InnerText
                    Case "Contact"
                        Me.Contact = x.InnerText
                    Case "ContactCompany"
                        Me.ContactCompany = x.InnerText
                    Case "ContactTel"
                        Me.ContactTel = x.InnerText
                    Case "ContactEmail"
                        Me.ContactEmail = x.InnerText
                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' IsActive holds one flag per stage and is read as IsActive(MyN) in Charge_Downtime, so it
    ''' needs an entry for every stage index used.
    ''' </summary>
    Public Structure Crew
        Dim ID As String
        Dim Name As String
        Dim DES As String
        Dim GenType As Integer
        Dim SubType As Integer
        Dim MAT As Double
        Dim INST As Double
        Dim UN As String
        Dim PROD As Double
        Dim HasMAT As Boolean
        Dim IsActive() As Boolean
    End Structure

    Public Structure GeneralCrew
        Dim GenType As Integer
        Dim EF0 As Integer
        Dim EF1 As Integer
        Dim UseEFF As Boolean

        Dim SubCrews() As SubCrew

        Dim IsActive() As Boolean
    End Structure

    ''' <summary>
    ''' Crews and Ncrews are parallel: Ncrews(j) is how many units of Crews(j) work together, and
    ''' both cost routines read Ncrews(j) for every j in Crews.
    ''' </summary>
    Public Structure SubCrew
        Dim Crews() As Crew
        Dim Ncrews() As Integer
        Dim IsActive() As Boolean
    End Structure

    Public Structure ConstructionTeam
        Dim Crews() As GeneralCrew

        Dim SHIFT_EFF_USE() As Boolean
        Dim SHIFT_EFF() As Double
        Dim SHIFT_Cost_F() As Double

        Dim Use_Wall_CONC_Delay As Boolean
        Dim Use_Wall_Delay_ALL As Boolean
        Dim Wall_Tdelay As Double

        Dim Use_EXC_Overlap As Boolean
        Dim EXC_Toverlap As Double
        Dim EXC_ChargeDownTime As Boolean

        Dim SLABS_UseCuring As Boolean
        Dim Slabs_Tcuring As Double

        Dim TB_ChargeDownTime As Boolean

        Dim SHIFTS_REG As Double
        Dim SHIFTS_SAT As Double
        Dim SHIFTS_SUN As Double
        Dim SAT_WORK As Boolean
        Dim SUN_WORK As Boolean

        Dim OVER_REG As Double
        Dim OVER_SAT As Double
        Dim OVER_SUN As Double
        Dim OVER_REG_USE As Boolean
        Dim OVER_SAT_USE As Boolean
        Dim OVER_SUN_USE As Boolean
    End Structure

    Public Structure ExpenseTracking
        Dim Dates() As Date
        Dim TotalCost() As Double
        Dim DayCost() As Double
    End Structure
#End Region

#Region "Cost StdWork Estimation"
    ''' <summary>
    ''' Returns in C_T the idle-time cost of one sub-crew: production × weekdays × Minst. Production
    ''' sums PROD × Ncrews over crews active for stage MyN, scaled by SHIFTS_REG capped at 1.
    ''' Example: active crews PROD 10 × 2 and PROD 5 × 1 give 25; with SHIFTS_REG 0.5 that is 12.5,
    ''' and Monday to the next Monday with Minst 2 gives 12.5 × 5 × 2 = 125.
    ''' </summary>
    Public Sub Charge_Downtime(ByRef MyN As Integer, ByRef Minst As Double, ByRef C As COST, ByRef nGEN As Integer, ByRef nSUB As Integer, ByRef T As ConstructionTeam, ByRef D_S As Date, ByRef D_F As Date, ByRef C_T As Double)
        Dim nc As Integer = T.Crews(nGEN).SubCrews(nSUB).Crews.GetUpperBound(0)
        Dim j As Integer
        Dim Tperiod, DUR As Integer
        Dim PROD_CREW As Double = 0
        For j = 0 To nc
            If T.Crews(nGEN).SubCrews(nSUB).Crews(j).IsActive(MyN) Then
                PROD_CREW += T.Crews(nGEN).SubCrews(nSUB).Crews(j).PROD * T.Crews(nGEN).SubCrews(nSUB).Ncrews(j)
            End If
        Next
        ' A fraction of a shift cuts production; more than one regular shift does not raise it.
        PROD_CREW = PROD_CREW * Math.Min(T.SHIFTS_REG, 1)

        Dim XD As Date = D_S
        ' CInt rounds the OLE date difference, so Monday to the next Monday gives 7.
        DUR = CInt(D_F.ToOADate - D_S.ToOADate)

        ' Counts weekend days with both ends included (2 for Monday to the next Monday). Times of
        ' day take part in the <= test; if D_F precedes D_S the loop doesn't run and DUR stays
        ' negative.
        Do While XD <= D_F
            If XD.DayOfWeek = DayOfWeek.Saturday _
            Or XD.DayOfWeek = DayOfWeek.Sunday Then Tperiod += 1
            XD = DateAdd(DateInterval.Day, 1, XD)
        Loop
        DUR = CInt(DUR - Tperiod)   'number of Normal working days of the period
        C_T = PROD_CREW * DUR * Minst
    End Sub

    ''' <summary>
    ''' Adds idle-time cost to a stage's tieback installation. DL_R and DL_S are the rock and soil
    ''' quantities added at this stage: the stage's own values for stage 0, otherwise the increase
    ''' over the previous stage. General crew 1 is charged, sub-crew 0 when soil tiebacks were
    ''' added, sub-crew 1 when only rock ones were; DELAY_SUB reports which and DELAY_COST the
    ''' amount. Otherwise nothing is added, DELAY_COST is 0 and DELAY_SUB is -1.
    ''' </summary>
    Public Sub Charge_TiebackDownTime(ByRef MyN As Integer, ByRef Minst As Double, ByRef C As COST, ByRef ST As List(Of Stage), ByRef TM As ConstructionTeam, ByRef D_1 As Date, ByRef D_2 As Date, ByRef DELAY_COST As Double, ByRef DELAY_SUB As Integer)
        Dim DL_R, DL_S As Double
        Dim cC As Boolean = False
        Dim MyDC As Double = 0
        Dim SuceptiblePILE As Integer = -1
        If MyN = 0 Then
            If ST(0).Cost_S.Qtb_Lrock > 0 Or ST(0).Cost_S.Qtb_Lsoil > 0 Then cC = True
            DL_R = ST(0).Cost_S.Qtb_Lrock
            DL_S = ST(0).Cost_S.Qtb_Lsoil
        Else
            If ST(MyN).Cost_S.Qtb_Lrock > 0 Or ST(MyN).Cost_S.Qtb_Lsoil > 0 Then cC = True
            DL_R = ST(MyN).Cost_S.Qtb_Lrock - ST(MyN - 1).Cost_S.Qtb_Lrock
            DL_S = ST(MyN).Cost_S.Qtb_Lsoil - ST(MyN - 1).Cost_S.Qtb_Lsoil
        End If
        If cC Then
            ' Example: previous stage rock 30, soil 20 and this stage rock 30, soil 50 give DL_R 0
            ' and DL_S 30, so this branch runs.
            If DL_R = 0 And DL_S > 0 Then       'STAGE SOIL ONLY HAS INSTALLED TIEBACKS  (not prestressed)
                Charge_Downtime(MyN, Minst, C, 1, 0, TM, D_1, D_2, MyDC)
                ST(MyN).Cost_S.Ctb_INST_Soil += MyDC
                SuceptiblePILE = 0
            End If
            If DL_R > 0 And DL_S = 0 Then       'STAGE ROCK ONLY HAS INSTALLED TIEBACKS  (not prestressed) 
                Charge_Downtime(MyN, Minst, C, 1, 1, TM, D_1, D_2, MyDC)
                SuceptiblePILE = 1
                ST(MyN).Cost_S.CTB_INST_Rock += MyDC
            End If
            ' When both grew, the whole charge goes to the soil sub-crew and soil cost.
            If DL_R > 0 And DL_S > 0 Then       'STAGE ROCK AND SOIL,  MIXED SOLUTION   HAS INSTALLED TIEBACKS (not prestressed)
                Charge_Downtime(MyN, Minst, C, 1, 0, TM, D_1, D_2, MyDC)
                SuceptiblePILE = 0
                ST(MyN).Cost_S.Ctb_INST_Soil += MyDC
            End If
        End If
        'tie up
        DELAY_SUB = SuceptiblePILE
        DELAY_COST = MyDC
    End Sub

    ''' <summary>
    ''' Stores the rounded unit cost of the chosen sub-crew into the matching field of C. For
    ''' general crew 0 the sub-crew follows from the wall type and C's pile sub-type, and nSUB is
    ''' ignored; for crews 1 and 2 nSUB picks it. Unmatched nGEN, wall type or nSUB values leave C
    ''' unchanged.
    ''' </summary>
    Public Sub Pass_SelectedCrews_ToBasicCost(ByRef nGEN As Integer, ByRef nSUB As Integer, ByRef MyW As Wall, ByRef T As ConstructionTeam, ByRef C As COST)
        Dim Ug As Double
        Dim indSUB As Integer
        Select Case nGEN
            Case 0  'mini pile (small diameter)
                Select Case MyW.WallType
                    Case 0  'mini pile
                        ' An SP_Type other than 0 or 1 leaves indSUB at its default of 0.
                        Select Case C.C_WALL.SP_Type    'determine sub-crew production and unit cost of selected crew for small diameeter piles
                            Case 0 : indSUB = 0
                            Case 1 : indSUB = 1
                        End Select
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(indSUB)), 3)  'in thousands
                        C.C_WALL.SP_INST(indSUB) = Ug
                    Case 1   'sheet pile/hybrid work
                        Select Case C.C_WALL.SHP_Type    'determine sub-crew production and unit cost  for full- depth shub/sheet peiling or for sheeting pilding only
                            Case 0 'full shub/sheet installation unit cost
                                indSUB = 2
                                Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(indSUB)), 3)  'in thousands
                                C.C_WALL.SHP_INST(0) = Ug
                            Case 1 ':sheet piling only
                                indSUB = 3
                                Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(indSUB)), 3)  'in thousands
                                C.C_WALL.SHP_INST(1) = Ug
                        End Select
                    Case 2  'soldier piles and laggs
                        indSUB = 4
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(indSUB)), 3)  'in thousands
                        C.C_WALL.SCP_INST(0) = Ug
                    Case 3  'soldier piles and segmental shot-creating concrete walls
                        indSUB = 5
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(indSUB)), 3)  'in thousands
                        C.C_WALL.SCP_INST(1) = Ug
                    ' Wall types 4 and 5 both set the soil cost from sub-crew 6 and the rock cost
                    ' from sub-crew 7.
                    Case 4  'trench shored sheets
                        indSUB = 6 'soil
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(indSUB)), 3)  'in thousands
                        C.C_WALL.SW_Trench_SOIL = Ug
                        indSUB = 7 'rock
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(indSUB)), 3)  'in thousands
                        C.C_WALL.SW_Trench_ROCK = Ug
                    Case 5  'trench formed concrete walls
                        indSUB = 6 'soil
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(indSUB)), 3)  'in thousands
                        C.C_WALL.SW_Trench_SOIL = Ug
                        indSUB = 7 'rock
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(indSUB)), 3)  'in thousands
                        C.C_WALL.SW_Trench_ROCK = Ug
                End Select
            Case 1  'excavation crew
                Select Case nSUB
                    Case 0  'soil crew
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(nSUB)), 3)  'in thousands
                        C.C_EXC.S_L = Ug
                    Case 1  'soft rock craw
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(nSUB)), 3)  'in thousands
                        C.C_EXC.R_L = Ug
                    Case 2  'blasting crew
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(nSUB)), 3)  'in thousands
                        C.C_EXC.B_L = Ug
                    Case 3  'haul and export soil
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(nSUB)), 3)  'in thousands
                        C.C_EXC.H_E = Ug
                End Select
            Case 2  'TIEBACK work
                Select Case nSUB
                    ' Choices 0 and 1 do the same work: both refresh the soil cost from sub-crew 0
                    ' at slot S_Type and the rock cost from sub-crew 1 at slot R_Type.
                    Case 0 : 'soil drilling crew and grouting crew
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(0)), 3)  'in thousands
                        C.C_TB.SC(C.C_TB.S_Type) = Ug
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(1)), 3)  'in thousands
                        C.C_TB.RC(C.C_TB.R_Type) = Ug
                    Case 1 : 'rock drilling crew and grouting crew
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(0)), 3)  'in thousands
                        C.C_TB.SC(C.C_TB.S_Type) = Ug
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(1)), 3)  'in thousands
                        C.C_TB.RC(C.C_TB.R_Type) = Ug
                    Case 2  'anchor stressing and bearing plates
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(2)), 3)  'in thousands
                        C.C_STR.INST = Ug
                        C.C_WALE.INST = Ug
                    Case 3  'sleeving
                        Ug = Math.Round(SubCrewAverageCost(T.Crews(nGEN).SubCrews(3)), 3)  'in thousands
                        C.C_SLB.C_INST = Ug
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Production-weighted average: sum of INST × PROD × Ncrews over sum of PROD × Ncrews. Example:
    ''' INST 2, PROD 10, 1 crew and INST 4, PROD 5, 2 crews give 60 / 20 = 3. IsActive is not
    ''' consulted, so every listed crew counts.
    ''' </summary>
    Public Function SubCrewAverageCost(ByRef S As SubCrew) As Double
        Dim j As Integer
        Dim UG As Double
        Dim TOTCOST, TOTPROD As Double

        For j = 0 To S.Crews.GetUpperBound(0)
            TOTCOST += S.Crews(j).INST * S.Crews(j).PROD * S.Ncrews(j)
            TOTPROD += S.Crews(j).PROD * S.Ncrews(j)
        Next

        Try
            ' Zero total production yields 0 instead of Infinity or NaN.
            If TOTPROD = 0 Then
                UG = 0
            Else
                UG = TOTCOST / TOTPROD
            End If
        Catch ex As Exception
            UG = 0
        End Try
        SubCrewAverageCost = UG
    End Function

#End Region

End Module
