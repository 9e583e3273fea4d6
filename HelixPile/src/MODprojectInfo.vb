''' <summary>
''' Holds a project's title-block data, drawing bounds and unit settings in one structure, and moves
''' it between defaults, printed pages, text, XML and a defaults file. ResetProjectInfo(MyI, MyU) is
''' the one place that turns a unit-system code into unit labels, conversion factors and rounding
''' digits. ProjectInfoFromXML calls it when it reads UnitSystem, so saved XML carries only the code
''' and not the derived fields. Most routines take the structure ByRef and patch Nothing strings in
''' place, so callers see those edits. PrintHeader reads the shared DesignSections and
''' nDesignSection, and OpenDefaultProjectInfo writes the shared DefaultCompany and DefaultEngineer.
''' </summary>
Module MODprojectInfo
    ''' <summary>
    ''' Value type: assigning it or passing it ByVal copies every field, so routines that must
    ''' change the caller's data take it ByRef.
    ''' </summary>
    Public Structure ProjectInformation
        Public Name As String
        Public Engineer As String
        Public FileNumber As String
        Public CalcDate As String
        Public Description As String
        Public Company As String
        ''' <summary>
        ''' Drawing bounds; ResetProjectInfo(MyI) sets Left -15, Right 15, Top 15 and Bottom -30,
        ''' and these four are saved in both the text and the XML form.
        ''' </summary>
        Public Left As Double
        Public Right As Double
        Public Top As Double
        Public Bottom As Double
        ''' <summary>
        ''' Unit labels for display; the two-argument ResetProjectInfo sets all of them for a
        ''' recognised code, while the one-argument form sets only UnitD, UnitDS, UnitF, UnitL,
        ''' UnitS and UnitFy.
        ''' </summary>
        Public UnitL As String
        Public UnitF As String
        Public UnitS As String
        Public UnitD As String
        Public UnitDS As String 'Soil Density
        Public UnitC As String
        Public UnitMM As String
        ''' <summary>
        ''' ResetProjectInfo(MyI, MyU) also recognises codes 4 to 7 as further variants; any other
        ''' value leaves the unit fields as they were.
        ''' </summary>
        Public UnitSystem As Integer '1 = US, 2 = METRIC, 3 = SI
        Public UnitA As String
        Public UnitSxx As String
        Public UnitI As String
        Public UnitgMat As String
        Public UnitE As String
        Public UnitFy As String
        Public UnitWL As String
        Public UnitWDL As String
        Public UnitFSUB As String
        Public UnitQ As String
        Public UnitM As String
        ''' <summary>
        ''' Multipliers paired with the unit system; only the two-argument ResetProjectInfo assigns
        ''' them, and none is written to text or XML.
        ''' </summary>
        Public ConvE As Double
        Public ConvAE As Double
        Public ConvEA As Double
        Public ConvG As Double
        Public ConvC As Double
        Public ConvDX As Double
        Public ConvDC As Double
        Public ConvLD As Double
        Public ConvEL As Double
        Public ConvWLtoF As Double
        Public ConvFY As Double
        Public ConvFSUB As Double
        Public RoundA As Integer    'NUMBER OF SIGNIFICANT DIGITS TO THE RIGHT OF DECIMAL
        Public RoundIX As Integer
        Public RoundSX As Integer
        Public RoundDX As Integer
        Public RoundF As Integer
        Public RoundM As Integer
        Public xREF As Double
        Public yREF As Double
        ''' <summary>
        ''' CopyProjectInfoLocationData carries these between projects, and the XML writers replace
        ''' Nothing here with empty text first.
        ''' </summary>
        Public MyAddress As String
        Public MyCity As String
        Public MyState As String
        Public MyCountry As String
        Public MyYear As String


    End Structure
    ''' <summary>
    ''' Restores identity defaults, bounds and part of the US label set; conversion factors, UnitC,
    ''' UnitA and the other labels keep whatever the structure already held.
    ''' </summary>
    Public Sub ResetProjectInfo(ByRef MyI As ProjectInformation)
        MyI.Name = "My Project"
        MyI.FileNumber = "1"
        MyI.Engineer = "Engineer"
        ' Today's date is stored as text through VB's implicit Date-to-String conversion, so its
        ' format follows the current culture.
        MyI.CalcDate = Date.Today
        MyI.Description = "Deep Excavation Project"
        MyI.Company = "My Company"
        MyI.MyState = ""
        MyI.MyCity = ""
        MyI.MyAddress = ""
        MyI.MyYear = ""
        MyI.MyCountry = ""
        MyI.Left = -15.0#
        MyI.Right = 15.0#
        MyI.Top = 15.0
        MyI.Bottom = -30.0

        MyI.UnitD = "in"
        MyI.UnitDS = "pcf"
        MyI.UnitF = "k"
        MyI.UnitL = "ft"
        MyI.UnitS = "ksf"
        MyI.UnitFy = "ksi"
        ' Only the code is set here; the matching conversion factors come from the two-argument
        ' overload.
        MyI.UnitSystem = 1
        MyI.RoundA = 2
        MyI.RoundDX = 3
        MyI.RoundSX = 2
        MyI.RoundIX = 2
        MyI.MyYear = ""
        MyI.MyAddress = ""
        MyI.MyCity = ""
        MyI.MyState = ""
        MyI.MyCountry = ""

    End Sub
    ''' <summary>
    ''' Copies from i1 into MyI: only address, city, year, country, state, Description, company and
    ''' engineer. The name, units and bounds of MyI are kept.
    ''' </summary>
    Public Sub CopyProjectInfoLocationData(ByRef i1 As ProjectInformation, ByRef MyI As ProjectInformation)
        MyI.Company = i1.Company
        MyI.Engineer = i1.Engineer
        MyI.MyAddress = i1.MyAddress
        MyI.MyCity = i1.MyCity
        MyI.MyYear = i1.MyYear
        MyI.MyCountry = i1.MyCountry
        MyI.MyState = i1.MyState
        MyI.Description = i1.Description
        MyI.MyYear = i1.MyYear

    End Sub
    ''' <summary>
    ''' Fills every unit label, conversion factor and rounding count for code MyU (1 US, 2 and 6
    ''' kN-based metric, 3 N-based SI, 4 tonne, 5 kg, 7 kN with mm sections) after replacing Nothing
    ''' text fields with empty strings. Identity fields and bounds are untouched, so
    ''' ProjectInfoFromXML can call it midway through reading without losing values it has already
    ''' read.
    ''' </summary>
    Public Sub ResetProjectInfo(ByRef MyI As ProjectInformation, ByRef MyU As Integer)
        If MyI.MyYear Is Nothing Then MyI.MyYear = ""
        If MyI.MyCity Is Nothing Then MyI.MyCity = ""
        If MyI.MyState Is Nothing Then MyI.MyState = ""
        If MyI.MyCountry Is Nothing Then MyI.MyCountry = ""
        If MyI.Description Is Nothing Then MyI.Description = ""
        If MyI.MyAddress Is Nothing Then MyI.MyAddress = ""
        If MyI.Company Is Nothing Then MyI.Company = ""

        ' UnitMM is set for every code, including codes the Select below does not match.
        MyI.UnitMM = "mm"

        ' There is no Case Else: for a code outside 1 to 7 only the guards and UnitMM take effect,
        ' and UnitSystem is not rewritten.
        Select Case MyU
            Case 1 'US

                MyI.UnitD = "in"
                MyI.UnitDS = "pcf"
                MyI.UnitF = "k"
                MyI.UnitL = "ft"
                MyI.UnitS = "ksf"
                MyI.UnitC = "psf"
                MyI.UnitFSUB = "pci"
                MyI.UnitA = "in^2"
                MyI.UnitE = "ksi"
                MyI.UnitgMat = "kcf"
                MyI.UnitI = "in4"
                MyI.UnitSxx = "in3"
                MyI.UnitFy = "ksi"
                MyI.UnitWL = "klf"
                MyI.UnitWDL = "plf"
                MyI.UnitQ = "psi"
                MyI.UnitM = "k-ft"
                MyI.UnitSystem = 1
                MyI.ConvE = 1.0#
                MyI.ConvAE = 1.0#
                MyI.ConvG = 0.001
                MyI.ConvC = 0.001
                ' 12/144 evaluates to 1/12, about 0.0833; ConvDC gets the same value.
                MyI.ConvDX = 12.0# / 144.0#
                MyI.ConvDC = 12.0# / 144.0#
                MyI.ConvLD = 12.0#
                MyI.ConvEA = 1.0#
                MyI.ConvEL = 144.0#
                MyI.ConvWLtoF = 0.001
                MyI.RoundA = 2
                MyI.RoundDX = 3
                MyI.RoundSX = 2
                MyI.RoundIX = 2
                MyI.RoundF = 2
                MyI.RoundM = 2
                MyI.ConvFY = 1.0
                MyI.ConvFSUB = 1.728

            Case 2 'Metric

                MyI.UnitD = "cm"
                MyI.UnitDS = "kN/m3"
                MyI.UnitF = "kN"
                MyI.UnitL = "m"
                MyI.UnitS = "kPa"
                MyI.UnitC = "kPa"
                MyI.UnitA = "cm2"
                MyI.UnitE = "MPa"
                MyI.UnitgMat = "kN/m3"
                MyI.UnitI = "cm4"
                MyI.UnitSxx = "cm3"
                MyI.UnitFy = "MPa"
                MyI.UnitWL = "kN/m"
                ' UnitWDL copies UnitWL, so this line must stay after UnitWL is assigned.
                MyI.UnitWDL = MyI.UnitWL
                MyI.UnitQ = "kPa"
                MyI.UnitM = "kN-m"

                MyI.UnitSystem = 2
                MyI.ConvE = 1000.0#
                MyI.ConvAE = 0.0001
                MyI.ConvG = 1.0#
                MyI.ConvC = 1.0#
                MyI.ConvDX = 0.01
                MyI.ConvDC = 0.001
                MyI.ConvLD = 100.0#
                MyI.ConvEA = 10000.0#
                MyI.ConvEL = 1.0#
                ' Derived from the two factors just set in this branch, so it must follow them:
                ' 1000 / 100^2 = 0.1. Above them it would use the previous system's values.
                MyI.ConvFY = MyI.ConvE / MyI.ConvLD ^ 2
                MyI.ConvWLtoF = 1.0#
                MyI.RoundA = 2
                MyI.RoundDX = 3
                MyI.RoundSX = 2
                MyI.RoundIX = 2
                MyI.RoundF = 1
                MyI.RoundM = 1
                MyI.ConvFSUB = 1.0#
                ' Built from the labels set above, giving "kN/m3" here; it must stay after UnitF
                ' and UnitL.
                MyI.UnitFSUB = MyI.UnitF & "/" & MyI.UnitL & "3"

            Case 3  'SI
                MyI.UnitD = "mm"
                MyI.UnitDS = "N/m3"
                MyI.UnitF = "N"
                MyI.UnitL = "m"
                MyI.UnitS = "Pa"
                MyI.UnitC = "Pa"
                MyI.UnitA = "mm2"
                MyI.UnitE = "N/mm2"
                MyI.UnitgMat = "N/m3"
                MyI.UnitI = "mm4"
                MyI.UnitSxx = "mm3"
                MyI.UnitFy = "N/mm2"
                MyI.UnitWL = "N/m"
                MyI.UnitWDL = MyI.UnitWL
                MyI.UnitQ = "N/m2"
                MyI.UnitM = "N-m"

                MyI.UnitSystem = 3
                MyI.ConvE = 1.0#
                MyI.ConvAE = 1.0#
                MyI.ConvG = 1.0#
                MyI.ConvC = 1.0#
                MyI.ConvDX = 0.001
                MyI.ConvDC = 0.001
                MyI.ConvLD = 1000.0#
                MyI.ConvEA = 1.0#
                MyI.ConvFY = 1.0
                ' 1000 * 1000 = 1,000,000.
                MyI.ConvEL = 1000.0# * 1000.0#
                MyI.ConvWLtoF = 1.0#
                MyI.RoundA = 2
                MyI.RoundDX = 3
                MyI.RoundSX = 2
                MyI.RoundIX = 2
                MyI.RoundF = 1
                MyI.RoundM = 1
                MyI.ConvFSUB = 1.0#
                MyI.UnitFSUB = MyI.UnitF & "/" & MyI.UnitL & "3"

            Case 4  'decimal european standard

                MyI.UnitD = "cm"
                MyI.UnitDS = "T/m3"
                MyI.UnitF = "T"
                MyI.UnitL = "m"
                MyI.UnitS = "T/m2"
                MyI.UnitC = "T/m2"
                MyI.UnitA = "cm2"
                MyI.UnitE = "T/m2"
                MyI.UnitgMat = "T/m3"
                MyI.UnitI = "cm4"
                MyI.UnitSxx = "cm3"
                MyI.UnitFy = "T/m2"
                MyI.UnitWL = "T/m"
                MyI.UnitWDL = MyI.UnitWL
                MyI.UnitQ = "T/m2"
                MyI.UnitM = "T-m"

                MyI.UnitSystem = 4
                MyI.ConvE = 1.0#
                MyI.ConvAE = 0.0001 '1 / 10000
                MyI.ConvG = 1.0#
                MyI.ConvC = 1.0#
                MyI.ConvDX = 0.01
                MyI.ConvDC = 0.001
                MyI.ConvLD = 100.0#
                MyI.ConvEA = 10000.0#
                ' 1 / 100^2 = 0.0001, the same value as ConvAE in this branch.
                MyI.ConvFY = MyI.ConvE / MyI.ConvLD ^ 2
                MyI.ConvEL = 1.0#
                MyI.ConvWLtoF = 1.0#
                MyI.RoundA = 2
                MyI.RoundDX = 3
                MyI.RoundSX = 2
                MyI.RoundIX = 2
                MyI.RoundF = 2
                MyI.RoundM = 3
                MyI.ConvFSUB = 1.0#
                MyI.UnitFSUB = MyI.UnitF & "/" & MyI.UnitL & "3"

            Case 5 'Decimal standard
                MyI.UnitD = "cm"
                MyI.UnitDS = "kg/m3"
                MyI.UnitF = "kg"
                MyI.UnitL = "m"
                MyI.UnitS = "kg/m2"
                MyI.UnitC = "kg/m2"
                MyI.UnitA = "cm2"
                MyI.UnitE = "kg/cm2"
                MyI.UnitgMat = "kg/m3"
                MyI.UnitI = "cm4"
                MyI.UnitSxx = "cm3"
                MyI.UnitFy = "kg/cm2"
                MyI.UnitWL = "kg/m"
                MyI.UnitWDL = MyI.UnitWL
                MyI.UnitQ = "kg/cm2"
                MyI.UnitM = "kg-m"

                MyI.UnitSystem = 5
                MyI.ConvE = 1.0#
                MyI.ConvAE = 1.0#
                MyI.ConvG = 1.0#
                MyI.ConvC = 1.0#
                MyI.ConvDX = 0.01
                MyI.ConvDC = 0.001
                MyI.ConvLD = 100.0#
                MyI.ConvEA = 1.0#
                MyI.ConvEL = 10000.0#
                MyI.ConvFY = 1.0
                MyI.ConvWLtoF = 1.0#
                MyI.RoundA = 2
                MyI.RoundDX = 3
                MyI.RoundSX = 2
                MyI.RoundIX = 2
                MyI.RoundF = 1
                MyI.RoundM = 1
                MyI.ConvFSUB = 1.0#
                MyI.UnitFSUB = MyI.UnitF & "/" & MyI.UnitL & "3"

            Case 6 'Metric

                MyI.UnitD = "m"
                MyI.UnitDS = "kN/m3"
                MyI.UnitF = "kN"
                MyI.UnitL = "m"
                MyI.UnitS = "kPa"
                MyI.UnitC = "kPa"
                MyI.UnitA = "m2"
                MyI.UnitE = "MPa"
                MyI.UnitgMat = "kN/m3"
                MyI.UnitI = "m4"
                MyI.UnitSxx = "m3"
                MyI.UnitFy = "MPa"
                MyI.UnitWL = "kN/m"
                MyI.UnitWDL = MyI.UnitWL
                MyI.UnitQ = "kPa"
                MyI.UnitM = "kN-m"

                MyI.UnitSystem = 6
                MyI.ConvE = 1000.0#
                MyI.ConvAE = 1.0#
                MyI.ConvG = 1.0#
                MyI.ConvC = 1.0#
                MyI.ConvDX = 1.0#
                MyI.ConvDC = 0.001
                MyI.ConvLD = 1.0#
                MyI.ConvEA = 1.0#
                MyI.ConvEL = 1.0#
                ' ConvLD is 1 here, so ConvFY equals ConvE: 1000 / 1^2 = 1000.
                MyI.ConvFY = MyI.ConvE / MyI.ConvLD ^ 2
                MyI.ConvWLtoF = 1.0#
                ' Areas, inertias and section moduli are in m2, m4 and m3 here, and these counts
                ' keep more decimal digits than any other system.
                MyI.RoundA = 7
                MyI.RoundDX = 6
                MyI.RoundSX = 10
                MyI.RoundIX = 10
                MyI.RoundF = 1
                MyI.RoundM = 1
                MyI.ConvFSUB = 1.0#
                MyI.UnitFSUB = MyI.UnitF & "/" & MyI.UnitL & "3"

            Case 7  'SI
                MyI.UnitD = "mm"
                MyI.UnitDS = "kN/m3"
                MyI.UnitF = "kN"
                MyI.UnitL = "m"
                MyI.UnitS = "kPa"
                MyI.UnitC = "kPa"
                MyI.UnitA = "mm2"
                MyI.UnitE = "MPa"
                MyI.UnitgMat = "kN/m3"
                MyI.UnitI = "mm4"
                MyI.UnitSxx = "mm3"
                MyI.UnitFy = "MPa"
                MyI.UnitWL = "kN/m"
                MyI.UnitWDL = MyI.UnitWL
                MyI.UnitQ = "kN/m2"
                MyI.UnitM = "kN-m"

                MyI.UnitSystem = 7
                MyI.ConvE = 1000.0#
                MyI.ConvAE = 0.000001 '1 mm2 = 1/1000000 m2
                MyI.ConvG = 1.0#
                MyI.ConvC = 1.0#
                MyI.ConvDX = 0.001
                MyI.ConvDC = 0.001
                MyI.ConvLD = 1000.0#
                MyI.ConvEA = 1000.0# * 1000.0#
                ' 1000 / 1000^2 = 0.001.
                MyI.ConvFY = MyI.ConvE / MyI.ConvLD ^ 2
                MyI.ConvEL = 1000.0# * 1000.0#
                MyI.ConvWLtoF = 1.0#
                ' Every rounding count is 1 in this system.
                MyI.RoundA = 1
                MyI.RoundDX = 1
                MyI.RoundSX = 1
                MyI.RoundIX = 1
                MyI.RoundF = 1
                MyI.RoundM = 1
                MyI.ConvFSUB = 1.0#
                MyI.UnitFSUB = MyI.UnitF & "/" & MyI.UnitL & "3"


        End Select

    End Sub
    ''' <summary>
    ''' Draws the company name, a page/date/file block and two boxed lines (project with the current
    ''' design section, then engineer) starting at (MyXo, MyYo). It returns the vertical space used
    ''' so the caller can place the next content below it.
    ''' </summary>
    Public Function PrintHeader(ByVal MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef ev As System.Drawing.Printing.PrintPageEventArgs, ByVal MyPGN As Integer) As Integer
        Dim MyTS As Integer = 14
        Dim MyY, MyX As Double
        Dim Myfont As Font = New Drawing.Font("Arial", MyTS, FontStyle.Bold)
        Dim myPen As Pen = New Pen(Drawing.Color.Black)
        Dim MyX1, MyY1, MyX2, MyY2 As Single
        Dim myBrush As SolidBrush = New SolidBrush(Drawing.Color.Black)

        MyY = MyYo
        MyX = MyXo
        myPen.Width = 1

        Myfont.Dispose()
        ' Company name in 18-point bold; the page, date and file block sits at a fixed x of 600
        ' whatever MyXo is.
        Myfont = New Drawing.Font("Times New Roman", 18, FontStyle.Bold)
        ev.Graphics.DrawString(MyI.Company, Myfont, myBrush, CSng(MyX), CSng(MyY))

        Myfont.Dispose()
        Myfont = New Drawing.Font("Times New Roman", 10, FontStyle.Bold)
        ev.Graphics.DrawString("Page: " & MyPGN, Myfont, myBrush, 600, CSng(MyY))
        MyY += 14
        ' Prints the day of printing (Today), not the stored CalcDate.
        ev.Graphics.DrawString("Date: " & Today, Myfont, myBrush, 600, CSng(MyY))
        ' Drawn 14 below the date without advancing MyY, so the next step's 40 is measured from
        ' the date line.
        ev.Graphics.DrawString("File: " & MyI.FileNumber, Myfont, myBrush, 600, CSng(MyY + 14))


        MyY += 40
        ' The section name comes from the shared DesignSections at index nDesignSection, not from
        ' MyI.
        ev.Graphics.DrawString("Project: " & MyI.Name & ", Design Section: " & DesignSections(nDesignSection).Name, Myfont, myBrush, CSng(MyX + 5), CSng(MyY))
        MyX1 = CSng(MyX)
        ' Each box starts 2 units above its text and is 700 wide and 25 high; DrawRectangle takes
        ' MyX2 and MyY2 as width and height, not as a corner.
        MyY1 = CSng(MyY - 2)
        MyX2 = 700
        MyY2 = 25
        ev.Graphics.DrawRectangle(myPen, MyX1, MyY1, MyX2, MyY2)


        MyY += 30
        ev.Graphics.DrawString("Prepared by: " & MyI.Engineer, Myfont, myBrush, CSng(MyX + 5), CSng(MyY))
        MyX1 = CSng(MyX)
        MyY1 = CSng(MyY - 2)
        MyX2 = 700
        MyY2 = 25
        ev.Graphics.DrawRectangle(myPen, MyX1, MyY1, MyX2, MyY2)


        MyY += 35
        MyY1 = CSng(MyY)
        MyY += 10
        ' Releases the GDI objects created above; only the last font is still undisposed at this
        ' point.
        Myfont.Dispose()
        myPen.Dispose()
        myBrush.Dispose()
        ' The total advance is 14 + 40 + 30 + 35 + 10 = 129, so every call returns 129 whatever
        ' MyYo is.
        PrintHeader = MyY - MyYo
    End Function
    ''' <summary>
    ''' Appends the project to e as six text lines plus one DIVS-separated line. P is ByRef, so the
    ''' Nothing-to-space replacements and the flattened Description stay in the caller's structure.
    ''' </summary>
    Public Sub ProjectInfoToString(ByRef e As String, ByRef P As ProjectInformation, ByRef DIVS As String)
        ' Description is forced onto one line so each field keeps exactly one line and the line
        ' positions stay fixed.
        If P.Description Is Nothing Then
            P.Description = " "
        Else
            P.Description = P.Description.Replace(vbNewLine, " ")
        End If

        ' A single space, not empty text, is stored for missing fields.
        If P.Engineer Is Nothing Then P.Engineer = " "
        If P.FileNumber Is Nothing Then P.FileNumber = " "
        If P.Company Is Nothing Then P.Company = " "
        If P.Name Is Nothing Then P.Name = " "
        e = e & P.Name & vbNewLine
        e = e & P.FileNumber & vbNewLine
        e = e & P.Engineer & vbNewLine
        e = e & P.Description & vbNewLine
        e = e & P.Company & vbNewLine

        ' CalcDate is a String; when it is Nothing, ToString throws, and the handler stores
        ' today's date so the line is still written.
        Try
            e = e & P.CalcDate.ToString & vbNewLine
        Catch ex As Exception
            P.CalcDate = Date.Today
            e = e & P.CalcDate.ToString & vbNewLine
        End Try

        ' The last line holds Left, Right, Top, Bottom, UnitSystem and five unit labels, with DIVS
        ' after each of the first nine; with "," and the defaults it reads
        ' -15,15,15,-30,1,in,pcf,k,ft,ksf.
        e = e & P.Left & DIVS & P.Right & DIVS & P.Top & DIVS & P.Bottom & DIVS
        e = e & P.UnitSystem & DIVS _
        & P.UnitD & DIVS _
        & P.UnitDS & DIVS _
        & P.UnitF & DIVS _
        & P.UnitL & DIVS _
        & P.UnitS & vbNewLine

    End Sub
    ''' <summary>
    ''' Writes a ProjectInfo element with an ID attribute and one child for each identity, bounds
    ''' and location field. Only the UnitSystem code is saved; the labels and factors are rebuilt
    ''' from it on load.
    ''' </summary>
    Public Sub ProjectInfoToXML(ByRef X As Xml.XmlWriter, ByRef MyI As ProjectInformation, ByVal ID As String)
        X.WriteStartElement("ProjectInfo")
        ' Nothing in the location fields and Description is replaced with empty text in the
        ' caller's structure before writing.
        If MyI.MyYear Is Nothing Then MyI.MyYear = ""
        If MyI.MyCity Is Nothing Then MyI.MyCity = ""
        If MyI.MyState Is Nothing Then MyI.MyState = ""
        If MyI.MyCountry Is Nothing Then MyI.MyCountry = ""
        If MyI.Description Is Nothing Then MyI.Description = ""
        If MyI.MyAddress Is Nothing Then MyI.MyAddress = ""


        ' XmlWriter accepts attributes only before any child content, so this must precede the
        ' WriteElementString calls.
        X.WriteAttributeString("ID", ID)

        X.WriteElementString("Name", MyI.Name)
        X.WriteElementString("Engineer", MyI.Engineer)
        X.WriteElementString("FileNumber", MyI.FileNumber)
        X.WriteElementString("CalcDate", MyI.CalcDate)
        X.WriteElementString("Description", MyI.Description)
        X.WriteElementString("Company", MyI.Company)
        X.WriteElementString("Left", CStr(MyI.Left))
        X.WriteElementString("Right", CStr(MyI.Right))
        X.WriteElementString("Top", CStr(MyI.Top))
        X.WriteElementString("Bottom", CStr(MyI.Bottom))
        X.WriteElementString("UnitSystem", CStr(MyI.UnitSystem))
        X.WriteElementString("Year", MyI.MyYear)
        X.WriteElementString("Address", MyI.MyAddress)
        X.WriteElementString("City", MyI.MyCity)
        X.WriteElementString("State", MyI.MyState)
        X.WriteElementString("Country", MyI.MyCountry)
        X.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Wraps the ProjectInfo element in an outer element named GENNAME that also carries GENNAME as
    ''' its Name attribute, so GENNAME must be a valid XML element name.
    ''' </summary>
    Public Sub ProjectInfoToXML(ByRef X As Xml.XmlWriter, ByRef MyI As ProjectInformation, ByVal ID As String, ByRef GENNAME As String)
        X.WriteStartElement(GENNAME)
        X.WriteAttributeString("Name", GENNAME)
        ProjectInfoToXML(X, MyI, ID)
        X.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Reads the children of xL by local name; unknown children are ignored, and absent ones leave
    ''' MyI's existing values.
    ''' </summary>
    Public Sub ProjectInfoFromXML(ByRef xL As Xml.XmlNode, ByRef MyI As ProjectInformation)

        ' An error on a child, such as an overflow in CInt or CDbl, skips that statement and
        ' continues with the next, so a bad value leaves its field as before.
        On Error Resume Next

        If MyI.MyYear Is Nothing Then MyI.MyYear = ""
        If MyI.MyCity Is Nothing Then MyI.MyCity = ""
        If MyI.MyState Is Nothing Then MyI.MyState = ""
        If MyI.MyCountry Is Nothing Then MyI.MyCountry = ""
        If MyI.Description Is Nothing Then MyI.Description = ""
        If MyI.MyAddress Is Nothing Then MyI.MyAddress = ""

        For Each xNODE As Xml.XmlNode In xL.ChildNodes

            Select Case xNODE.LocalName
                Case "Name"
                    MyI.Name = xNODE.InnerText

                Case "Engineer"
                    MyI.Engineer = xNODE.InnerText

                Case "FileNumber"
                    MyI.FileNumber = xNODE.InnerText

                Case "CalcDate"
                    MyI.CalcDate = xNODE.InnerText

                Case "Description"
                    MyI.Description = xNODE.InnerText

                Case "Company"
                    MyI.Company = xNODE.InnerText

                Case "Left"
                    ' Val reads the leading number and ignores the rest: "12.5ft" gives 12.5, and
                    ' empty text gives 0.
                    MyI.Left = CDbl(Val(xNODE.InnerText))

                Case "Right"
                    MyI.Right = CDbl(Val(xNODE.InnerText))

                Case "Top"
                    MyI.Top = CDbl(Val(xNODE.InnerText))

                Case "Bottom"
                    MyI.Bottom = CDbl(Val(xNODE.InnerText))

                Case "UnitSystem"
                    MyI.UnitSystem = CInt(Val(xNODE.InnerText))
                    ' Rebuilds all unit labels, factors and rounding from the code. It touches no
                    ' identity or bounds field and only fills location fields that are still
                    ' Nothing, so its position among the children does not matter.
                    Call ResetProjectInfo(MyI, MyI.UnitSystem)

                Case "Year"
                    MyI.MyYear = xNODE.InnerText

                Case "Address"
                    MyI.MyAddress = xNODE.InnerText

                Case "City"
                    MyI.MyCity = xNODE.InnerText

                Case "State"
                    MyI.MyState = xNODE.InnerText

                Case "Country"
                    MyI.MyCountry = xNODE.InnerText

            End Select


        Next xNODE

    End Sub


    ''' <summary>
    ''' Loads the default company and engineer from Default.def, preferring a user copy over the
    ''' file under ParentDirectory, and records them in the shared DefaultCompany and
    ''' DefaultEngineer.
    ''' </summary>
    Public Sub OpenDefaultProjectInfo(ByRef MyI As ProjectInformation)

        Dim a, DEFDATA As String
        Dim P As Integer
        Dim DIR As String = ModMain.ParentDirectory

        If Not DIR.EndsWith("\") Then DIR = DIR & "\"
        DIR = DIR & "TXTdata\Default.def"
        Dim UserDIR As String = MOD_ScratchWriter.GetDeepEXDocumentsFolder & "\"
        UserDIR = UserDIR & ModMain.TemporaryFilesDirectory & "Default\Default.def"

        ' The user copy is used only when it exists; otherwise the file under ParentDirectory is
        ' read.
        If My.Computer.FileSystem.FileExists(UserDIR) Then DIR = UserDIR

        Try
            'some files being used by another process
            Try
                ' File number 100 is fixed. If opening fails, handle 100 is closed in case it was
                ' left open and the open is tried once more; a second failure goes to the outer
                ' handler.
                FileOpen(100, DIR, OpenMode.Input)
            Catch ex1 As Exception
                FileClose(100)
                FileOpen(100, DIR, OpenMode.Input)
            End Try

            ' Reads the whole file into DEFDATA with a vbNewLine after each line; DEFDATA starts
            ' as Nothing, which VB concatenation treats as empty text.
            Do Until EOF(100)
                a = LineInput(100)
                DEFDATA = DEFDATA & a & vbNewLine
            Loop
            FileClose(100)

            ' The four calls below share the cursor P, which starts at 0, and take the file's
            ' fields in order: company first, then engineer.
            MyI.Company = ModMain.GetTextToCharNew(DEFDATA, P, vbNewLine)
            DefaultCompany = MyI.Company

            MyI.Engineer = ModMain.GetTextToCharNew(DEFDATA, P, vbNewLine)
            DefaultEngineer = MyI.Engineer

            ' These two fields are read only to advance P; their values are not kept.
            a = ModMain.GetTextToCharNew(DEFDATA, P, vbNewLine)
            a = ModMain.GetTextToCharNew(DEFDATA, P, vbNewLine)

        Catch ex As Exception
            ' Any failure, including a missing file, shows the full exception text, and fields
            ' assigned before the failure keep their new values.
            MessageBox.Show(ex.ToString)

        End Try

    End Sub

End Module
