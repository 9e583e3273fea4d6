' Holds the limits that bound automatic redesign of supports and walls, and drives that redesign
' for a design section. It also moves the limits between XML, a delimited text format and unit
' systems. DEEP_Redesign carries the limits. Reset_RedesignParameters fills defaults by unit
' system and ModifyUnits_RedesignParameters rescales them. RedesignToString and StringToRedesign
' must keep the same field order and version tests, so text written by one is read by the other.
' Redesign_DesignSection_All runs Redesign_All_Supports, then wall shear redesign, then passes
' wall section materials to every design section; support redesign dispatches on the support type
' code and collects its messages into the caller's ECHO text.
Imports System.Math
Imports System.Xml
Module MOD_Redesign

#Region "Classes"
    ''' <summary>
    ''' Container of redesign limits for one design section, held there as DEEP_RED and read by the
    ''' support and wall redesign routines. Copy, WriteToXML and ReadXML each name every field by
    ''' hand, and RedesignToString and StringToRedesign name most of them, so a new field has to be
    ''' added to each of these.
    ''' </summary>
    Public Class DEEP_Redesign
        Public STR_KeepSame As Boolean
        Public STR_Dplus As Double
        Public STR_Dminus As Double
        Public STR_DPmax As Double
        Public STR_DPmin As Double
        Public STR_DPs As Double
        Public STR_Tpmax As Double
        Public STR_Tpmin As Double
        Public STR_TP_DT As Double
        ''' <summary>
        ''' Reset_RedesignParameters never sets this and ModifyUnits_RedesignParameters leaves it
        ''' unscaled, so it keeps 200 unless Copy or ReadXML supplies another value; the text format
        ''' does not carry it.
        ''' </summary>
        Public STR_KLR_MAX As Double = 200
        Public SLB_Dmax As Double ' (in) MAXIMUM DEPTH
        Public SLB_DSslab As Double 'SCANNING INTERVAL - DIMENSIONS OF SLAB
        Public SLB_DS As Double 'SCANNING INTERVAL - STEEL REINFORCEMENT
        Public SLB_Increase As Boolean
        Public SLB_Smax As Double 'MAXIMUM SPACE BETWEEN BARS
        Public SLB_Smin As Double 'MINIMUM SPACE BETWEEN BARS 'REDESIGN ONLY
        ''' <summary>
        ''' Reset_RedesignParameters sets this pair to #4 and #11 in unit system 1 and to D10 and
        ''' D20 otherwise. ModifyUnits_RedesignParameters rescales both bar diameter and area.
        ''' </summary>
        Public SLB_MaxBar As Rebar
        Public SLB_MinBar As Rebar
        Public TB_Lmax As Double ' (ft/m"in") 
        Public TB_Lmin As Double     'REDESIGN ONLY
        Public TB_DL As Double 'REDESIGN ONLY
        Public TB_DX As Double ' (in) DIAMETER
        Public WL_SLW_Increase As Boolean
        Public WL_SLW_Dmax As Double ' (in) maximum for waler beam
        Public WL_SLW_DT As Double ' interval for waler beam increments
        ''' <summary>
        ''' Reset_RedesignParameters sets this pair to #6 and #11 in unit system 1 and to D10 and
        ''' D28 otherwise; older text files get D14 as the minimum instead.
        ''' </summary>
        Public WL_MaxBar As Rebar
        Public WL_MinBar As Rebar

        Public WL_SP_KeepWithinLimits As Boolean
        Public WL_SP_Dplus As Double ' (in.) -maximum added depth 
        Public WL_SP_Dminus As Double
        Public WL_SH_KeepSameMan As Boolean
        Public Toe_FS As Double 'This is the redesign factor of safety
        Public Toe_FS_Cantilever As Double ' This is the redesign factor of safety when Toe Penetration is set to zero
        Public Use_Toe_FS As Boolean
        Public Toe_DL As Double
        'Option to continue with optimization even if design does not satisfy minimum column reinforcement requirement.
        Public IgnoreMinColumnReinforcement As Boolean = False
        ''' <summary>
        ''' Copies Redesign parameters
        ''' </summary>
        ''' <param name="v">Receives the copy</param>
        ''' <remarks>29.02.2024 Created</remarks>
        Public Sub Copy(ByRef v As MOD_Redesign.DEEP_Redesign)
            ' v is replaced by a new instance before any field is set, so the object the caller's
            ' variable held is dropped and this instance is only read. A field added to the class
            ' but not to this list keeps the default of the new instance in the copy.
            v = New MOD_Redesign.DEEP_Redesign
            v.STR_KeepSame = Me.STR_KeepSame
            v.STR_Dplus = Me.STR_Dplus
            v.STR_Dminus = Me.STR_Dminus
            v.STR_DPmax = Me.STR_DPmax
            v.STR_DPmin = Me.STR_DPmin
            v.STR_DPs = Me.STR_DPs
            v.STR_Tpmax = Me.STR_Tpmax
            v.STR_Tpmin = Me.STR_Tpmin
            v.STR_TP_DT = Me.STR_TP_DT
            v.STR_KLR_MAX = Me.STR_KLR_MAX
            v.SLB_Dmax = Me.SLB_Dmax
            v.SLB_DSslab = Me.SLB_DSslab
            v.SLB_DS = Me.SLB_DS
            v.SLB_Increase = Me.SLB_Increase
            v.SLB_Smax = Me.SLB_Smax
            v.SLB_Smin = Me.SLB_Smin
            v.SLB_MaxBar = Me.SLB_MaxBar
            v.SLB_MinBar = Me.SLB_MinBar
            v.TB_Lmax = Me.TB_Lmax
            v.TB_Lmin = Me.TB_Lmin
            v.TB_DL = Me.TB_DL
            v.TB_DX = Me.TB_DX
            v.WL_SLW_Increase = Me.WL_SLW_Increase
            v.WL_SLW_Dmax = Me.WL_SLW_Dmax
            v.WL_SLW_DT = Me.WL_SLW_DT
            v.WL_MaxBar = Me.WL_MaxBar
            v.WL_MinBar = Me.WL_MinBar
            v.WL_SP_KeepWithinLimits = Me.WL_SP_KeepWithinLimits
            v.WL_SP_Dplus = Me.WL_SP_Dplus
            v.WL_SP_Dminus = Me.WL_SP_Dminus
            v.WL_SH_KeepSameMan = Me.WL_SH_KeepSameMan
            v.Toe_FS = Me.Toe_FS
            v.Toe_FS_Cantilever = Me.Toe_FS_Cantilever
            v.Use_Toe_FS = Me.Use_Toe_FS
            v.Toe_DL = Me.Toe_DL
            v.IgnoreMinColumnReinforcement = Me.IgnoreMinColumnReinforcement
        End Sub

        ''' <summary>
        ''' Writes instance to XML file
        ''' </summary>
        ''' <param name="w">XMl file</param>
        ''' <param name="ID">Object ID</param>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            ' Writes one DEEP_Redesign element with an ID attribute and one child element per
            ' field. Numbers and Booleans pass through Visual Basic's implicit conversion to
            ' String, and ReadXML converts the same text back. The four bars go through
            ' WriteRebarToXML under element names that ReadXML matches.
            w.WriteStartElement("DEEP_Redesign")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("STR_KeepSame", Me.STR_KeepSame)
            w.WriteElementString("STR_Dplus", Me.STR_Dplus)
            w.WriteElementString("STR_Dminus", Me.STR_Dminus)
            w.WriteElementString("STR_DPmax", Me.STR_DPmax)
            w.WriteElementString("STR_DPmin", Me.STR_DPmin)
            w.WriteElementString("STR_DPs", Me.STR_DPs)
            w.WriteElementString("STR_Tpmax", Me.STR_Tpmax)
            w.WriteElementString("STR_Tpmin", Me.STR_Tpmin)
            w.WriteElementString("STR_TP_DT", Me.STR_TP_DT)
            w.WriteElementString("STR_KLR_MAX", Me.STR_KLR_MAX)
            w.WriteElementString("SLB_Dmax", Me.SLB_Dmax)
            w.WriteElementString("SLB_DSslab", Me.SLB_DSslab)
            w.WriteElementString("SLB_DS", Me.SLB_DS)
            w.WriteElementString("SLB_Increase", Me.SLB_Increase)
            w.WriteElementString("SLB_Smax", Me.SLB_Smax)
            w.WriteElementString("SLB_Smin", Me.SLB_Smin)
            ' The second argument is a fixed ID from 0 to 3, one per bar, in the order slab max,
            ' slab min, waler max, waler min.
            WriteRebarToXML(w, "0", SLB_MaxBar, "SLB_MaxBar")
            WriteRebarToXML(w, "1", SLB_MinBar, "SLB_MinBar")
            w.WriteElementString("TB_Lmax", Me.TB_Lmax)
            w.WriteElementString("TB_Lmin", Me.TB_Lmin)
            w.WriteElementString("TB_DL", Me.TB_DL)
            w.WriteElementString("TB_DX", Me.TB_DX)
            w.WriteElementString("WL_SLW_Increase", Me.WL_SLW_Increase)
            w.WriteElementString("WL_SLW_Dmax", Me.WL_SLW_Dmax)
            w.WriteElementString("WL_SLW_DT", Me.WL_SLW_DT)
            WriteRebarToXML(w, "2", WL_MaxBar, "WL_MaxBar")
            WriteRebarToXML(w, "3", WL_MinBar, "WL_MinBar")

            w.WriteElementString("WL_SP_KeepWithinLimits", Me.WL_SP_KeepWithinLimits)
            w.WriteElementString("WL_SP_Dplus", Me.WL_SP_Dplus)
            w.WriteElementString("WL_SP_Dminus", Me.WL_SP_Dminus)
            w.WriteElementString("WL_SH_KeepSameMan", Me.WL_SH_KeepSameMan)
            w.WriteElementString("Toe_FS", Me.Toe_FS)
            w.WriteElementString("Toe_FS_Cantilever", Me.Toe_FS_Cantilever)
            w.WriteElementString("Use_Toe_FS", Me.Use_Toe_FS)
            w.WriteElementString("Toe_DL", Me.Toe_DL)
            w.WriteElementString("IgnoreMinColumnReinforcement", Me.IgnoreMinColumnReinforcement)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Reads instance from XML file
        ''' </summary>
        ''' <param name="wn">XML file node</param>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            Dim s As String

            ' Each child is matched by its local name, so element order does not matter. Names not
            ' listed are passed over, and a field whose element is absent keeps the value it had
            ' before the call.
            For Each vn As System.Xml.XmlNode In wn
                s = vn.LocalName
                Select Case s
                    Case "STR_KeepSame"
                        ' InnerText converts implicitly to the field's type. Boolean fields take
                        ' the True or False text that WriteToXML produces. Text that does not
                        ' convert raises an exception, which ends the loop with the earlier fields
                        ' already set.
                        Me.STR_KeepSame = vn.InnerText
                    Case "STR_Dplus"
                        Me.STR_Dplus = vn.InnerText
                    Case "STR_Dminus"
                        Me.STR_Dminus = vn.InnerText
                    Case "STR_DPmax"
                        Me.STR_DPmax = vn.InnerText
                    Case "STR_DPmin"
                        Me.STR_DPmin = vn.InnerText
                    Case "STR_DPs"
                        Me.STR_DPs = vn.InnerText
                    Case "STR_Tpmax"
                        Me.STR_Tpmax = vn.InnerText
                    Case "STR_Tpmin"
                        Me.STR_Tpmin = vn.InnerText
                    Case "STR_TP_DT"
                        Me.STR_TP_DT = vn.InnerText
                    Case "STR_KLR_MAX"
                        Me.STR_KLR_MAX = vn.InnerText
                    Case "SLB_Dmax"
                        Me.SLB_Dmax = vn.InnerText
                    Case "SLB_DSslab"
                        Me.SLB_DSslab = vn.InnerText
                    Case "SLB_DS"
                        Me.SLB_DS = vn.InnerText
                    Case "SLB_Increase"
                        Me.SLB_Increase = vn.InnerText
                    Case "SLB_Smax"
                        Me.SLB_Smax = vn.InnerText
                    Case "SLB_Smin"
                        Me.SLB_Smin = vn.InnerText
                    Case "SLB_MaxBar"
                        ' Bars are parsed by ReadRebarXML from the whole node rather than from its
                        ' inner text, filling the named bar field.
                        ReadRebarXML(vn, SLB_MaxBar)
                    Case "SLB_MinBar"
                        ReadRebarXML(vn, SLB_MinBar)
                    Case "TB_Lmax"
                        Me.TB_Lmax = vn.InnerText
                    Case "TB_Lmin"
                        Me.TB_Lmin = vn.InnerText
                    Case "TB_DL"
                        Me.TB_DL = vn.InnerText
                    Case "TB_DX"
                        Me.TB_DX = vn.InnerText
                    Case "WL_SLW_Increase"
                        Me.WL_SLW_Increase = vn.InnerText
                    Case "WL_SLW_Dmax"
                        Me.WL_SLW_Dmax = vn.InnerText
                    Case "WL_SLW_DT"
                        Me.WL_SLW_DT = vn.InnerText
                    Case "WL_MaxBar"
                        ReadRebarXML(vn, WL_MaxBar)
                    Case "WL_MinBar"
                        ReadRebarXML(vn, WL_MinBar)
                    Case "WL_SP_KeepWithinLimits"
                        Me.WL_SP_KeepWithinLimits = vn.InnerText
                    Case "WL_SP_Dplus"
                        Me.WL_SP_Dplus = vn.InnerText
                    Case "WL_SP_Dminus"
                        Me.WL_SP_Dminus = vn.InnerText
                    Case "WL_SH_KeepSameMan"
                        Me.WL_SH_KeepSameMan = vn.InnerText
                    Case "Toe_FS"
                        Me.Toe_FS = vn.InnerText
                    Case "Toe_FS_Cantilever"
                        Me.Toe_FS_Cantilever = vn.InnerText
                    Case "Use_Toe_FS"
                        Me.Use_Toe_FS = vn.InnerText
                    Case "Toe_DL"
                        Me.Toe_DL = vn.InnerText
                    Case "IgnoreMinColumnReinforcement"
                        Me.IgnoreMinColumnReinforcement = vn.InnerText
                End Select
            Next
        End Sub

    End Class
#End Region

#Region "FUNCTIONS"

    ''' <summary>
    ''' Modifies units of the redesign parameters
    ''' </summary>
    ''' <param name="R">THe redesign object that is being used for the analyis</param>
    ''' <param name="U">Unit conversion constants</param>
    ''' <remarks>28.02.2024: Created</remarks>
    Public Sub ModifyUnits_RedesignParameters(ByRef R As DEEP_Redesign, ByRef U As UnitConversion, ByRef DoROund As Boolean)
        ' Rescales the stored limits in place: the STR_ and SLB_ lengths, TB_DX, the WL_SLW_ and
        ' WL_SP_ values and bar diameters by U.Dx, bar areas by U.Dx squared. Booleans,
        ' STR_KLR_MAX and the factors of safety stay as they are. Each call multiplies again, so
        ' it must run once per change of units. With U.Dx = 2, an STR_Dplus of 1.5 becomes 3.
        R.STR_Dplus *= U.Dx
        R.STR_Dminus *= U.Dx
        R.STR_DPmax *= U.Dx
        R.STR_DPmin *= U.Dx
        R.STR_DPs *= U.Dx
        R.STR_Tpmax *= U.Dx
        R.STR_Tpmin *= U.Dx
        R.STR_TP_DT *= U.Dx
        R.SLB_Dmax *= U.Dx
        R.SLB_DSslab *= U.Dx
        R.SLB_DS *= U.Dx
        R.SLB_Smax *= U.Dx 'MAXIMUM SPACE BETWEEN BARS
        R.SLB_Smin *= U.Dx 'MINIMUM SPACE BETWEEN BARS 'REDESIGN ONLY
        R.SLB_MaxBar.D *= U.Dx
        ' Areas scale with the square of the length factor: with U.Dx = 2, an Ast of 0.31 becomes
        ' 1.24.
        R.SLB_MaxBar.Ast *= U.Dx ^ 2
        R.SLB_MinBar.D *= U.Dx
        R.SLB_MinBar.Ast *= U.Dx ^ 2
        ' The three TB_ lengths and Toe_DL use the separate factor U.L, not U.Dx.
        R.TB_Lmax *= U.L ' (ft/m"in") 
        R.TB_Lmin *= U.L     'REDESIGN ONLY
        R.TB_DL *= U.L        'REDESIGN ONLY
        R.TB_DX *= U.Dx ' (in) DIAMETER
        R.WL_SLW_Dmax *= U.Dx ' (in) maximum for waler beam
        R.WL_SLW_DT *= U.Dx ' interval for waler beam increments
        R.WL_MaxBar.D *= U.Dx
        R.WL_MaxBar.Ast *= U.Dx ^ 2
        R.WL_MinBar.D *= U.Dx
        R.WL_MinBar.Ast *= U.Dx ^ 2

        R.WL_SP_Dplus *= U.Dx ' (in.) -maximum added depth 
        R.WL_SP_Dminus *= U.Dx
        R.Toe_DL *= U.L
    End Sub

    ''' <summary>
    ''' Fills R with starting limits chosen by MyI.UnitSystem. Case 1 is one fixed set with # bar
    ''' names and case 2 another fixed set with D bar names. Any value above 2 scales the case 2
    ''' numbers of the STR_, SLB_ and WL_SP_ fields by ConvLD / 100. A UnitSystem of 0 or less
    ''' matches no case, so only the two toe factors of safety set after the Select change. Bars
    ''' come from RebarFrom on the shared Rebars table by name.
    ''' </summary>
    Public Sub Reset_RedesignParameters(ByRef R As DEEP_Redesign, MyI As ProjectInformation)
        Select Case MyI.UnitSystem
            Case 1
                ' 0 converts implicitly to False for these Boolean flags.
                R.STR_KeepSame = 0
                R.STR_Dplus = 1.5
                R.STR_Dminus = 1.5
                R.STR_DPmax = 48
                R.STR_DPmin = 12
                R.STR_DPs = 2
                R.STR_Tpmax = 1.5
                R.STR_Tpmin = 0.375
                R.STR_TP_DT = 0.125

                R.SLB_Dmax = 30 ' (in) MAXIMUM DEPTH
                R.SLB_DSslab = 2 'SCANNING INTERVAL - DIMENSIONS OF SLAB
                R.SLB_DS = 1 'SCANNING INTERVAL - STEEL REINFORCEMENT
                R.SLB_Increase = True
                R.SLB_Smax = 12
                R.SLB_Smin = 4 'MINIMUM SPACE BETWEEN BARS 'REDESIGN ONLY
                R.TB_Lmax = 50 ' (ft/m"in") 
                R.TB_Lmin = 10      'REDESIGN ONLY
                R.TB_DL = 5         'REDESIGN ONLY
                R.TB_DX = 1 ' (in) DIAMETER
                R.TB_DL = 5 ' (ft) SCANNING INTERVAL
                R.WL_SLW_Increase = 0
                R.WL_SLW_Dmax = 60 ' (in) maximum for waler beam
                R.WL_SLW_DT = 6 ' interval for waler beam increments
                R.WL_SP_Dminus = 1.5 ' (in.) -maximum added depth 
                R.WL_SP_Dplus = 1.5 ' (in.) -maximum added depth 
                R.WL_SP_KeepWithinLimits = 0
                R.Toe_DL = 1  'UNIT KEPT FROM INPUT
                R.WL_MinBar = RebarFrom(Rebars, "#6")
                R.WL_MaxBar = RebarFrom(Rebars, "#11")
                R.SLB_MinBar = RebarFrom(Rebars, "#4")
                R.SLB_MaxBar = RebarFrom(Rebars, "#11")
            Case 2
                R.STR_KeepSame = 0
                R.STR_Dplus = 4
                R.STR_Dminus = 4
                R.STR_DPmax = 90
                R.STR_DPmin = 20
                R.STR_DPs = 2
                R.STR_Tpmax = 4
                R.STR_Tpmin = 1
                R.STR_TP_DT = 0.25

                R.SLB_Dmax = 60 ' (in) MAXIMUM DEPTH
                R.SLB_DSslab = 2 'SCANNING INTERVAL - DIMENSIONS OF SLAB
                R.SLB_DS = 1 'SCANNING INTERVAL - STEEL REINFORCEMENT
                R.SLB_Increase = True
                R.SLB_Smax = 30
                R.SLB_Smin = 10 'MINIMUM SPACE BETWEEN BARS 'REDESIGN ONLY
                R.TB_Lmax = 18 ' (ft/m"in") 
                R.TB_Lmin = 4      'REDESIGN ONLY
                R.TB_DL = 0.5  'REDESIGN ONLY
                R.TB_DX = 0.25 ' (in) DIAMETER
                R.Toe_DL = 1  'UNIT KEPT FROM INPUT
                R.WL_SLW_Increase = 0
                R.WL_SLW_Dmax = 150 ' (in) maximum for waler beam
                R.WL_SLW_DT = 10 ' interval for waler beam increments
                R.WL_SP_Dminus = 5 ' (in.) -maximum added depth 
                R.WL_SP_Dplus = 5 ' (in.) -maximum added depth 
                R.WL_SP_KeepWithinLimits = 0
                R.Toe_DL = 0.5     'REDESIGN ONLY
                R.WL_MinBar = RebarFrom(Rebars, "D10")
                R.WL_MaxBar = RebarFrom(Rebars, "D28")
                R.SLB_MinBar = RebarFrom(Rebars, "D10")
                R.SLB_MaxBar = RebarFrom(Rebars, "D20")
            ' With ConvLD = 50, STR_DPmax becomes 90 * 50 / 100 = 45 and SLB_Smin becomes 10 * 50
            ' / 100 = 5. With ConvLD = 100 the values equal those of case 2. The TB_, Toe_DL and
            ' WL_SLW_ values are not scaled.
            Case Is > 2
                R.STR_KeepSame = 0
                R.STR_Dplus = 4 * MyI.ConvLD / 100
                R.STR_Dminus = 4 * MyI.ConvLD / 100
                R.STR_DPmax = 90 * MyI.ConvLD / 100
                R.STR_DPmin = 20 * MyI.ConvLD / 100
                R.STR_DPs = 2 * MyI.ConvLD / 100
                R.STR_Tpmax = 4 * MyI.ConvLD / 100
                R.STR_Tpmin = 1 * MyI.ConvLD / 100
                R.STR_TP_DT = 0.25 * MyI.ConvLD / 100

                R.SLB_Dmax = 60 * MyI.ConvLD / 100 ' (in) MAXIMUM DEPTH
                R.SLB_DSslab = 2 * MyI.ConvLD / 100 'SCANNING INTERVAL - DIMENSIONS OF SLAB
                R.SLB_DS = 1 * MyI.ConvLD / 100 'SCANNING INTERVAL - STEEL REINFORCEMENT
                R.SLB_Increase = True
                R.SLB_Smax = 30 * MyI.ConvLD / 100
                R.SLB_Smin = 10 * MyI.ConvLD / 100 'MINIMUM SPACE BETWEEN BARS 'REDESIGN ONLY
                R.TB_Lmax = 18 ' (ft/m"in") 
                R.TB_Lmin = 4      'REDESIGN ONLY
                R.TB_DL = 0.5  'REDESIGN ONLY
                R.TB_DX = 0.25 ' (in) DIAMETER
                R.Toe_DL = 0.5  'UNIT KEPT FROM INPUT
                R.WL_SLW_Increase = 0
                R.WL_SLW_Dmax = 150 ' (in) maximum for waler beam
                R.WL_SLW_DT = 10 ' interval for waler beam increments
                R.WL_SP_Dminus = 5 * MyI.ConvLD / 100 ' (in.) -maximum added depth 
                R.WL_SP_Dplus = 5 * MyI.ConvLD / 100 ' (in.) -maximum added depth 
                R.WL_SP_KeepWithinLimits = 0
                R.Toe_DL = 0.5     'REDESIGN ONLY
                R.WL_MinBar = RebarFrom(Rebars, "D10")
                R.WL_MaxBar = RebarFrom(Rebars, "D28")
                R.SLB_MinBar = RebarFrom(Rebars, "D10")
                R.SLB_MaxBar = RebarFrom(Rebars, "D20")
        End Select
        ' Set after the Select, so every unit system gets 1.4 and 1.5, including values that
        ' matched no case.
        R.Toe_FS = 1.4 'This is the redesign factor of safety
        R.Toe_FS_Cantilever = 1.5
    End Sub

    ''' <summary>
    ''' Appends the limits to e as text lines, with fields on a line separated by DIVS and each line
    ''' ended by vbCrLf. The line and field order is the order StringToRedesign reads, so both must
    ''' change together. Bars are written only when MyVER is at least 8.185, and Toe_FS_Cantilever
    ''' only from 12.31. STR_KLR_MAX and IgnoreMinColumnReinforcement are never written.
    ''' </summary>
    Public Sub RedesignToString(ByRef e As String, ByRef R As DEEP_Redesign, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation)

        'ADDED ON BUILD 7.010
        'SLB    
        e = e & R.SLB_Dmax & DIVS & R.SLB_DS & DIVS & R.SLB_DSslab & DIVS & R.SLB_Increase & DIVS & R.SLB_Smax & DIVS & R.SLB_Smin & vbCrLf
        ' The STR_ line is built in two statements. The trailing DIVS here continues the same line
        ' with STR_Tpmax and STR_Tpmin.
        e = e & R.STR_Dminus & DIVS & R.STR_Dplus & DIVS & R.STR_DPmax & DIVS & R.STR_DPmin & DIVS & R.STR_DPs & DIVS & R.STR_KeepSame & DIVS & R.STR_TP_DT & DIVS
        e = e & R.STR_Tpmax & DIVS & R.STR_Tpmin & vbCrLf
        e = e & R.TB_DL & DIVS & R.TB_DX & DIVS & R.TB_Lmax & DIVS & R.TB_Lmin & vbCrLf
        e = e & R.Toe_DL & DIVS & R.Toe_FS & DIVS & R.Use_Toe_FS & vbCrLf
        e = e & R.WL_SH_KeepSameMan & vbCrLf
        e = e & R.WL_SLW_Dmax & DIVS & R.WL_SLW_DT & DIVS & R.WL_SLW_Increase & vbCrLf
        e = e & R.WL_SP_Dminus & DIVS & R.WL_SP_Dplus & DIVS & R.WL_SP_KeepWithinLimits & vbCrLf
        ' Each bar is written by RebarToString, and StringToRedesign reads it back with
        ' RebarFromString in the same order: waler max, waler min, slab max, slab min.
        If MyVER >= 8.185 Then
            e = e & RebarToString(R.WL_MaxBar, DIVS)
            e = e & RebarToString(R.WL_MinBar, DIVS)
            e = e & RebarToString(R.SLB_MaxBar, DIVS)
            e = e & RebarToString(R.SLB_MinBar, DIVS)
        Else
            ' Below 8.185 nothing is written for the bars. Instead R's four bars are set to fixed
            ' sizes picked by unit system, so this call then changes R.
            If MyI.UnitSystem > 1 Then
                R.WL_MinBar = RebarFrom(Rebars, "D14")
                R.WL_MaxBar = RebarFrom(Rebars, "D28")
                R.SLB_MinBar = RebarFrom(Rebars, "D10")
                R.SLB_MaxBar = RebarFrom(Rebars, "D20")
            Else
                R.WL_MinBar = RebarFrom(Rebars, "#6")
                R.WL_MaxBar = RebarFrom(Rebars, "#11")
                R.SLB_MinBar = RebarFrom(Rebars, "#4")
                R.SLB_MaxBar = RebarFrom(Rebars, "#11")
            End If
        End If
        ' Toe_FS_Cantilever goes on a line of its own, matching the final read in
        ' StringToRedesign.
        If MyVER >= 12.31 Then
            e = e & R.Toe_FS_Cantilever & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Reads redesign parameters from string.
    ''' </summary>
    ''' <param name="e">String coming in</param>
    ''' <param name="nST">Starting posiition</param>
    ''' <param name="R">Redesign object</param>
    ''' <param name="MyI">Project information</param>
    ''' <returns>Last position of string</returns>
    ''' <remarks>23.10.2023: Reviewed</remarks>
    Public Function StringToRedesign(ByRef e As String, ByRef nST As Integer, ByRef R As DEEP_Redesign, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation) As Integer
        ' Parses text written by RedesignToString from index nST of e and returns the index just
        ' past what was read. j is the cursor. After each field it moves by the field's text
        ' length plus 1 for a DIVS separator, or plus 2 for vbCrLf. DIVS must therefore be one
        ' character, and lines must end in the two-character vbCrLf. Lstr is the last valid index
        ' and is passed to GetTextToChar as the scan limit.
        Dim S As String
        Dim Lstr As Integer = e.Length - 1
        Dim j As Integer = nST

        'SLB
        S = GetTextToChar(e, j, Lstr, DIVS, True)
        R.SLB_Dmax = S
        ' For SLB_Dmax to SLB_Increase the step uses the raw text read. Example: text "30"
        ' followed by DIVS advances j by 3.
        j += S.Length + 1
        S = GetTextToChar(e, j, Lstr, DIVS, True)
        R.SLB_DS = S
        j += S.Length + 1
        S = GetTextToChar(e, j, Lstr, DIVS, True)
        R.SLB_DSslab = S
        j += S.Length + 1
        S = GetTextToChar(e, j, Lstr, DIVS, True)
        R.SLB_Increase = S
        j += S.Length + 1
        R.SLB_Smax = GetTextToChar(e, j, Lstr, DIVS, True)
        ' From here on the step uses the stored value turned back into text. The cursor lands
        ' right only when the value prints as it was written, for example 12 read and printed as
        ' "12".
        S = R.SLB_Smax.ToString
        j += S.Length + 1
        ' The last field of a line is read up to vbCrLf, and the cursor steps 2 past its text.
        R.SLB_Smin = GetTextToChar(e, j, Lstr, vbCrLf, True)
        S = R.SLB_Smin.ToString
        j += S.Length + 2

        'STR
        R.STR_Dminus = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.STR_Dminus.ToString
        j += S.Length + 1
        R.STR_Dplus = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.STR_Dplus.ToString
        j += S.Length + 1
        R.STR_DPmax = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.STR_DPmax.ToString
        j += S.Length + 1
        R.STR_DPmin = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.STR_DPmin.ToString
        j += S.Length + 1
        R.STR_DPs = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.STR_DPs.ToString
        j += S.Length + 1
        ' STR_KeepSame is Boolean, so its text must convert to a Boolean, and the cursor moves by
        ' the length of True or False.
        R.STR_KeepSame = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.STR_KeepSame.ToString
        j += S.Length + 1
        R.STR_TP_DT = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.STR_TP_DT.ToString
        j += S.Length + 1
        R.STR_Tpmax = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.STR_Tpmax.ToString
        j += S.Length + 1

        R.STR_Tpmin = GetTextToChar(e, j, Lstr, vbCrLf, True)
        S = R.STR_Tpmin.ToString
        j += S.Length + 2

        'TB
        R.TB_DL = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.TB_DL.ToString
        j += S.Length + 1
        R.TB_DX = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.TB_DX.ToString
        j += S.Length + 1
        R.TB_Lmax = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.TB_Lmax.ToString
        j += S.Length + 1
        R.TB_Lmin = GetTextToChar(e, j, Lstr, vbCrLf, True)
        S = R.TB_Lmin.ToString
        j += S.Length + 2

        'TOE
        R.Toe_DL = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.Toe_DL.ToString
        j += S.Length + 1
        R.Toe_FS = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.Toe_FS.ToString
        j += S.Length + 1
        R.Use_Toe_FS = GetTextToChar(e, j, Lstr, vbCrLf, True)
        S = R.Use_Toe_FS.ToString
        j += S.Length + 2

        ' This line holds only WL_SH_KeepSameMan.
        R.WL_SH_KeepSameMan = GetTextToChar(e, j, Lstr, vbCrLf, True)
        S = R.WL_SH_KeepSameMan.ToString
        j += S.Length + 2


        'WL_SLW
        R.WL_SLW_Dmax = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.WL_SLW_Dmax.ToString
        j += S.Length + 1
        R.WL_SLW_DT = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.WL_SLW_DT.ToString
        j += S.Length + 1
        R.WL_SLW_Increase = GetTextToChar(e, j, Lstr, vbCrLf, True)
        S = R.WL_SLW_Increase.ToString
        j += S.Length + 2

        'WL_sp
        R.WL_SP_Dminus = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.WL_SP_Dminus.ToString
        j += S.Length + 1
        R.WL_SP_Dplus = GetTextToChar(e, j, Lstr, DIVS, True)
        S = R.WL_SP_Dplus.ToString
        j += S.Length + 1
        R.WL_SP_KeepWithinLimits = GetTextToChar(e, j, Lstr, vbCrLf, True)
        S = R.WL_SP_KeepWithinLimits.ToString
        j += S.Length + 2

        'REBAR
        If MyVER >= 8.185 Then
            RebarFromString(e, R.WL_MaxBar, DIVS, j)
            RebarFromString(e, R.WL_MinBar, DIVS, j)
            RebarFromString(e, R.SLB_MaxBar, DIVS, j)
            RebarFromString(e, R.SLB_MinBar, DIVS, j)
        Else
            If MyI.UnitSystem = 1 Then
                R.WL_MinBar = RebarFrom(Rebars, "#6")
                R.WL_MaxBar = RebarFrom(Rebars, "#11")
                R.SLB_MinBar = RebarFrom(Rebars, "#4")
                R.SLB_MaxBar = RebarFrom(Rebars, "#11")
            Else
                R.WL_MinBar = RebarFrom(Rebars, "D14")
                R.WL_MaxBar = RebarFrom(Rebars, "D28")
                R.SLB_MinBar = RebarFrom(Rebars, "D10")
                R.SLB_MaxBar = RebarFrom(Rebars, "D20")
            End If
        End If

        ' Toe_FS_Cantilever starts from Toe_FS with a floor of 1.2: Toe_FS = 1.1 gives 1.2, and
        ' Toe_FS = 1.4 gives 1.4. From 12.31 the stored value replaces this derived one.
        R.Toe_FS_Cantilever = R.Toe_FS
        If R.Toe_FS_Cantilever <= 1.2 Then
            R.Toe_FS_Cantilever = 1.2
        End If
        If MyVER >= 12.31 Then
            R.Toe_FS_Cantilever = GetTextToCharNew(e, j, vbCrLf)
        End If
        ' The caller continues parsing e from this index.
        Return j
    End Function


    ''' <summary>
    ''' Redesigns support iSP of design section nDES, choosing the routine by its Type: 0 tieback, 1
    ''' strut, 2 raker, 3 slab, 4 and 5 refused, 6 waler. The tieback branch reads DS(nDES), while
    ''' the strut and slab branches read P3.DesignSections(nDES), so both must be the same section.
    ''' With OptAskToContinueB False no box is shown and each confirmation counts as Yes. The
    ''' resulting text ends in MSSGS and is appended to ECHO.
    ''' </summary>
    Sub RedesignSupport(ByRef DS() As DesignSection, ByRef nDES As Integer, ByRef iSP As Integer, ByRef AskForWarningsB As Boolean, ByRef ECHO As String,
                        ByRef OptAskToContinueB As Boolean, ByRef P3 As Project3D_Deep, ByVal AutomaticallySelect As Boolean)
        Dim Re As Integer
        Dim MSSG As String = ""
        Dim MSSGS As String = ""
        Dim ST As Integer
        Dim iSPo As Integer = iSP
        ST = DS(nDES).Supports(iSP).Type
        ' A DPmax or DPmin of zero is treated as limits never set. The whole DEEP_RED block is
        ' then refilled with defaults for the section's unit system before any redesign reads it.
        If DS(nDES).DEEP_RED.STR_DPmax = 0 Or DS(nDES).DEEP_RED.STR_DPmin = 0 Then
            Reset_RedesignParameters(DS(nDES).DEEP_RED, DS(nDES).MyInfo)
        End If
        Select Case ST
            Case 0  'TIEBACK
                MSSG = "This action will redesign support " & iSP & vbCrLf
                MSSG = MSSG & "The old support properties will be replaced" & vbCrLf
                MSSG = MSSG & "Do you want to proceed?"
                If OptAskToContinueB Then
                    Re = MsgBox(MSSG, vbYesNo, MyProgName & ": WARNING")
                Else
                    Re = vbYes
                End If
                If Re = vbYes Then
                    Dim S1(), S2() As Integer
                    With P3
                        ' The boring is copied into a local and passed to the redesign. Whatever
                        ' the redesign leaves in MyBor is then stored back at the same index of
                        ' P3.Borings.
                        Dim MyBor As Boring = .Borings(DS(nDES).BoringIndex)
                        Tieback.Redesign_TiebackSupportBase(iSP, nDES, .Tiebacks, DS(nDES).Staging(0).MyWall, DS(nDES).Staging(0).Water, MyBor, DS(nDES).MyInfo, S1, S2, _
                                                                .Soils, MOD_SoilCodes.UserSoilCodes(0), DS, MSSGS, P3)
                        .Borings(DS(nDES).BoringIndex) = MyBor
                    End With
                    ' Only the MSSGS text from the tieback redesign is shown here; it is also
                    ' appended to ECHO at the end.
                    If Not MSSGS = "" Then
                        If OptAskToContinueB Then
                            MsgBox(MSSGS, vbOKOnly, MyProgName & ":  Optimization results")
                        End If
                    End If
                End If
            Case 1  'STRUT
                MSSG = "This action will redesign support " & iSPo & vbCrLf
                MSSG = MSSG & "The old support properties will be replaced" & vbCrLf
                MSSG = MSSG & "Do you want to proceed?"
                If OptAskToContinueB Then
                    Re = MsgBox(MSSG, vbYesNo, MyProgName & ": WARNING")
                Else
                    Re = vbYes
                End If
                ' The old section name is taken before the redesign so the message can show it
                ' beside the new one. StrutSectionType 0 reads the steel strut list and 2 the
                ' timber list. Any other value leaves MSSGX empty, and the message then shows no
                ' old name.
                Dim iSPX As Integer = DS(nDES).Supports(iSP).Index
                Dim MSSGX As String
                Select Case DS(nDES).Supports(iSP).StrutSectionType
                    Case 0
                        MSSGX = P3.Struts(iSPX).BM.Section
                    Case 2
                        MSSGX = P3.TimberStrutSections(iSPX).Name
                    Case Else

                End Select


                If Re = vbYes Then
                    ' Redesign_StrutSupports returns False when no section is found. On True, the
                    ' new name is read from P3.Struts through the support's Index after the call,
                    ' so it reflects the redesign.
                    If Not Redesign_StrutSupports(iSPo, P3.DesignSections(nDES).Supports, P3.Struts, MSSG, SteelCodes(P3.DesignSections(nDES).MySupportSteelCodeALL),
                            P3.DesignSections(nDES).DEEP_RED.STR_KeepSame, P3.DesignSections(nDES).DEEP_RED.STR_KeepSame, P3.DesignSections(nDES).DEEP_RED.STR_Dplus,
                            P3.DesignSections(nDES).DEEP_RED.STR_Dminus, P3.DesignSections(nDES).DEEP_RED.STR_DPmin, P3.DesignSections(nDES).DEEP_RED.STR_DPmax,
                            P3.DesignSections(nDES).DEEP_RED.STR_DPs, P3.DesignSections(nDES).DEEP_RED.STR_Tpmin, P3.DesignSections(nDES).DEEP_RED.STR_Tpmax,
                            P3.DesignSections(nDES).DEEP_RED.STR_TP_DT, P3.DesignSections(nDES).MyInfo, P3.DesignSections, nDES, P3, AutomaticallySelect) Then
                        MSSG = "Solver failed to optimize section-strut support " & iSPo & vbCrLf
                        MSSG = MSSG & "Try changing support data manually" & vbCrLf
                        If OptAskToContinueB Then
                            MsgBox(MSSG, vbOKOnly, MyProgName & ": WARNING")
                        End If
                    Else
                        MSSG = "Solver optimized section for strut support " & iSPo & vbCrLf
                        MSSG = MSSG & "Old section was: " & MSSGX & vbCrLf
                        MSSG = MSSG & "New section is: " & P3.Struts(P3.DesignSections(nDES).Supports(iSP).Index).BM.Section & vbCrLf
                        MSSG = MSSG & "Supports with same section have been updated."
                        If OptAskToContinueB Then
                            MsgBox(MSSG, vbOKOnly, MyProgName & ": Steel Section Optimization")
                        End If
                    End If
                    ' Either outcome's text becomes MSSGS. If the user answers No, MSSGS stays
                    ' empty and nothing reaches ECHO.
                    MSSGS = MSSG
                End If
            Case 2  'RAKER
                MSSG = "This action will redesign support " & iSPo & vbCrLf
                MSSG = MSSG & "The old support properties will be replaced" & vbCrLf
                MSSG = MSSG & "Do you want to proceed?"
                If OptAskToContinueB Then
                    Re = MsgBox(MSSG, vbYesNo, MyProgName & ": WARNING")
                Else
                    Re = vbYes
                End If
                Dim iSPX As Integer = DS(nDES).Supports(iSP).Index
                Dim MSSGX As String
                Select Case DS(nDES).Supports(iSP).StrutSectionType
                    Case 0
                        MSSGX = P3.Struts(iSPX).BM.Section
                    Case 2
                        MSSGX = P3.TimberStrutSections(iSPX).Name
                End Select
                If Re = vbYes Then
                    If Not Redesign_StrutSupports(iSPo, P3.DesignSections(nDES).Supports, P3.Struts, MSSG, SteelCodes(P3.DesignSections(nDES).MySupportSteelCodeALL),
                            P3.DesignSections(nDES).DEEP_RED.STR_KeepSame, P3.DesignSections(nDES).DEEP_RED.STR_KeepSame, P3.DesignSections(nDES).DEEP_RED.STR_Dplus,
                            P3.DesignSections(nDES).DEEP_RED.STR_Dminus, P3.DesignSections(nDES).DEEP_RED.STR_DPmin, P3.DesignSections(nDES).DEEP_RED.STR_DPmax,
                            P3.DesignSections(nDES).DEEP_RED.STR_DPs, P3.DesignSections(nDES).DEEP_RED.STR_Tpmin, P3.DesignSections(nDES).DEEP_RED.STR_Tpmax,
                            P3.DesignSections(nDES).DEEP_RED.STR_TP_DT, P3.DesignSections(nDES).MyInfo, P3.DesignSections, nDES, P3, AutomaticallySelect) Then
                        MSSG = "Solver failed to optimize section-strut support " & iSPo & vbCrLf
                        MSSG = MSSG & "Try changing support data manually" & vbCrLf
                        If OptAskToContinueB Then
                            MsgBox(MSSG, vbOKOnly, MyProgName & ": WARNING")
                        End If
                    Else
                        MSSG = "Solver optimized section for raker support " & iSPo & vbCrLf
                        MSSG = MSSG & "Old section was: " & MSSGX & vbCrLf
                        ' The raker message reads the new section through iSPo, which equals iSP
                        ' because neither changes in this method.
                        MSSG = MSSG & "New section is: " & P3.Struts(P3.DesignSections(nDES).Supports(iSPo).Index).BM.Section & vbCrLf
                        MSSG = MSSG & "Supports with same section have been updated."
                        If OptAskToContinueB Then
                            MsgBox(MSSG, vbOKOnly, MyProgName & ": Steel Section Optimization")
                        End If
                    End If
                    MSSGS = MSSG
                End If
            Case 3  'SLAB
                MSSG = "This action will redesign support " & iSPo & vbCrLf
                MSSG = MSSG & "The old support properties will be replaced" & vbCrLf
                MSSG = MSSG & "Do you want to proceed?"
                If OptAskToContinueB Then
                    Re = MsgBox(MSSG, vbYesNo, MyProgName & ": WARNING")
                Else
                    Re = vbYes
                End If
                If Re = vbYes Then
                    ' Any exception from the slab redesign is caught. Without prompts its
                    ' message is placed in MSSGS for this support.
                    Try
                        Dim Sup As New Support_New
                        Dim slabCI As Integer = DS(nDES).ConcCodeIndex
                        Dim ss, ss1 As String
                        ' Whatever MSSG holds after Redesign_SlabSupport returns True is kept
                        ' beneath the heading line of the success message.
                        If Not Sup.Redesign_SlabSupport(P3.DesignSections(nDES).Supports(iSPo), P3.Slabs, MSSG, ConcreteCodes(P3.DesignSections(nDES).ConcCodeIndex), P3.DesignSections(nDES).ConcCodeIndex,
                                                        P3.DesignSections(nDES).ProjectInfo.UnitSystem, P3.DesignSections, iSP, nDES, ss, ss1, P3) Then
                            MSSG = "Solver failed to optimize concrete slab support " & iSPo & vbCrLf
                            MSSG = MSSG & "Try changing support data manually" & vbCrLf
                            If OptAskToContinueB Then
                                MsgBox(MSSG, vbOKOnly, MyProgName & ": WARNING")
                            End If
                        Else
                            MSSG = "Solver optimized slab section for support " & iSPo & vbCrLf & MSSG
                            If OptAskToContinueB Then
                                MsgBox(MSSG, vbOKOnly, MyProgName & ": Slab Section Optimization")
                            End If
                        End If
                        MSSGS = MSSG
                    Catch ex As Exception
                        If OptAskToContinueB Then
                            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": CONCRETE REDESIGN ERROR")
                        Else
                            MSSGS = "Concrete slab redesign error for support " & iSPo & ": " & ex.Message & vbCrLf
                        End If
                    End Try
                End If
            ' Fixed and spring supports are only reported, not changed, and the message still goes
            ' to ECHO.
            Case 4
                MSSG = "Fixed supports can not be redesigned " & iSPo & vbCrLf
                If OptAskToContinueB Then
                    MsgBox(MSSG, vbOKOnly, MyProgName & ": MESSAGE ")
                End If
                MSSGS = MSSG
            Case 5
                MSSG = "Spring supports can not be redesigned " & iSPo & vbCrLf
                If OptAskToContinueB Then
                    MsgBox(MSSG, vbOKOnly, MyProgName & ": MESSAGE")
                End If
                MSSGS = MSSG

            ' The waler branch asks nothing and records the same short message every time. The
            ' optimizer receives the whole DS array and P3.
            Case 6
                MSSG = "Waler support optimization"
                Dim v As New WaleSupport
                v.OptimizeWalerSupport(DS, nDES, iSPo, P3)
                MSSGS = MSSG
        End Select
        If Not MSSGS = "" Then
            ECHO = ECHO & MSSGS
        End If
    End Sub
    ''' <summary>
    ''' Same dispatch as RedesignSupport, but for one design section passed directly. Strut names
    ''' and updates go through the caller's MyStruts list instead of P3.Struts. nDES is still passed
    ''' on, because the strut, slab and waler routines also receive P3.DesignSections. The waler
    ''' branch works on P3.DesignSections(nDES) rather than on DS.
    ''' </summary>
    Sub RedesignSupportSingleDS(ByRef DS As DesignSection, ByRef iSP As Integer, ByRef AskForWarningsB As Boolean, ByRef ECHO As String,
                                ByRef OptAskToContinueB As Boolean, ByRef P3 As Project3D_Deep, ByRef MyTiebacks() As Tieback, ByRef MyStruts As List(Of Strut), ByRef nDES As Integer, ByVal AutomaticallySelect As Boolean)
        Dim Re As Integer
        Dim MSSG As String = ""
        Dim MSSGS As String = ""
        Dim ST As Integer
        Dim iSPo As Integer = iSP

        ST = DS.Supports(iSP).Type
        If DS.DEEP_RED.STR_DPmax = 0 Or DS.DEEP_RED.STR_DPmin = 0 Then
            Reset_RedesignParameters(DS.DEEP_RED, DS.MyInfo)
        End If
        Select Case ST

            Case 0  'TIEBACK
                MSSG = "This action will redesign support " & iSP & vbCrLf
                MSSG = MSSG & "The old support properties will be replaced" & vbCrLf
                MSSG = MSSG & "Do you want to proceed?"
                If OptAskToContinueB Then
                    Re = MsgBox(MSSG, vbYesNo, MyProgName & ": WARNING")
                Else
                    Re = vbYes
                End If
                If Re = vbYes Then
                    Dim iW As Integer = DS.Supports(iSP).WallIndex
                    If Not MSSGS = "" Then
                        If OptAskToContinueB Then
                            MsgBox(MSSGS, vbOKOnly, MyProgName & ":  Optimization results")
                        End If
                    End If
                End If
            Case 1  'STRUT
                MSSG = "This action will redesign support " & iSPo & vbCrLf
                MSSG = MSSG & "The old support properties will be replaced" & vbCrLf
                MSSG = MSSG & "Do you want to proceed?"
                If OptAskToContinueB Then
                    Re = MsgBox(MSSG, vbYesNo, MyProgName & ": WARNING")
                Else
                    Re = vbYes
                End If

                Dim iSPx As Integer = DS.Supports(iSP).Index
                Dim MSSGX As String
                Select Case DS.Supports(iSP).StrutSectionType
                    Case 0
                        ' Old names come from MyStruts for steel sections and from
                        ' P3.TimberStrutSections for timber.
                        MSSGX = MyStruts(iSPx).BM.Section
                    Case 2
                        MSSGX = P3.TimberStrutSections(iSPx).Name
                    Case Else

                End Select

                If Re = vbYes Then
                    If Not Redesign_StrutSupports(iSPo, DS.Supports, MyStruts, MSSG, SteelCodes(DS.MySupportSteelCodeALL),
                            DS.DEEP_RED.STR_KeepSame, DS.DEEP_RED.STR_KeepSame, DS.DEEP_RED.STR_Dplus,
                            DS.DEEP_RED.STR_Dminus, DS.DEEP_RED.STR_DPmin, DS.DEEP_RED.STR_DPmax,
                            DS.DEEP_RED.STR_DPs, DS.DEEP_RED.STR_Tpmin, DS.DEEP_RED.STR_Tpmax,
                            DS.DEEP_RED.STR_TP_DT, DS.MyInfo, P3.DesignSections, nDES, P3, AutomaticallySelect) Then
                        MSSG = "Solver failed to optimize section-strut support " & iSPo & vbCrLf
                        MSSG = MSSG & "Try changing support data manually" & vbCrLf
                        If OptAskToContinueB Then
                            MsgBox(MSSG, vbOKOnly, MyProgName & ": WARNING")
                        End If
                    Else
                        MSSG = "Solver optimized section for strut support " & iSPo & vbCrLf
                        MSSG = MSSG & "Old section was: " & MSSGX & vbCrLf
                        MSSG = MSSG & "New section is: " & MyStruts(DS.Supports(iSP).Index).BM.Section & vbCrLf
                        MSSG = MSSG & "Supports with same section have been updated."
                        If OptAskToContinueB Then
                            MsgBox(MSSG, vbOKOnly, MyProgName & ": Steel Section Optimization")
                        End If
                    End If
                    MSSGS = MSSG
                End If
            Case 2  'RAKER

                MSSG = "This action will redesign support " & iSPo & vbCrLf
                MSSG = MSSG & "The old support properties will be replaced" & vbCrLf
                MSSG = MSSG & "Do you want to proceed?"
                If OptAskToContinueB Then
                    Re = MsgBox(MSSG, vbYesNo, MyProgName & ": WARNING")
                Else
                    Re = vbYes
                End If
                Dim iSPx As Integer = DS.Supports(iSP).Index
                Dim MSSGX As String
                Select Case DS.Supports(iSP).StrutSectionType
                    Case 0
                        MSSGX = MyStruts(iSPx).BM.Section
                    Case 2
                        MSSGX = P3.TimberStrutSections(iSPx).Name
                End Select

                If Re = vbYes Then
                    If Not Redesign_StrutSupports(iSPo, DS.Supports, MyStruts, MSSG, SteelCodes(DS.MySupportSteelCodeALL),
                            DS.DEEP_RED.STR_KeepSame, DS.DEEP_RED.STR_KeepSame, DS.DEEP_RED.STR_Dplus,
                            DS.DEEP_RED.STR_Dminus, DS.DEEP_RED.STR_DPmin, DS.DEEP_RED.STR_DPmax,
                            DS.DEEP_RED.STR_DPs, DS.DEEP_RED.STR_Tpmin, DS.DEEP_RED.STR_Tpmax,
                            DS.DEEP_RED.STR_TP_DT, DS.MyInfo, P3.DesignSections, nDES, P3, AutomaticallySelect) Then
                        MSSG = "Solver failed to optimize section-strut support " & iSPo & vbCrLf
                        MSSG = MSSG & "Try changing support data manually" & vbCrLf
                        If OptAskToContinueB Then
                            MsgBox(MSSG, vbOKOnly, MyProgName & ": WARNING")
                        End If
                    Else
                        MSSG = "Solver optimized section for raker support " & iSPo & vbCrLf
                        MSSG = MSSG & "Old section was: " & MSSGX & vbCrLf
                        MSSG = MSSG & "New section is: " & MyStruts(DS.Supports(iSPo).Index).BM.Section & vbCrLf
                        MSSG = MSSG & "Supports with same section have been updated."
                        If OptAskToContinueB Then
                            MsgBox(MSSG, vbOKOnly, MyProgName & ": Steel Section Optimization")
                        End If
                    End If
                    MSSGS = MSSG
                End If
            Case 3  'SLAB
                MSSG = "This action will redesign support " & iSPo & vbCrLf
                MSSG = MSSG & "The old support properties will be replaced" & vbCrLf
                MSSG = MSSG & "Do you want to proceed?"
                If OptAskToContinueB Then
                    Re = MsgBox(MSSG, vbYesNo, MyProgName & ": WARNING")
                Else
                    Re = vbYes
                End If
                If Re = vbYes Then
                    Try
                        Dim Sup As New Support_New
                        Dim slabCI As Integer = DS.ConcCodeIndex
                        Dim ss, ss1 As String
                        ' Unlike the strut branches, the slab redesign here still reads slabs from
                        ' P3.Slabs.
                        If Not Sup.Redesign_SlabSupport(DS.Supports(iSPo), P3.Slabs, MSSG, ConcreteCodes(DS.ConcCodeIndex), DS.ConcCodeIndex, DS.ProjectInfo.UnitSystem, P3.DesignSections, iSP, nDES, ss, ss1, P3) Then
                            MSSG = "Solver failed to optimize concrete slab support " & iSPo & vbCrLf
                            MSSG = MSSG & "Try changing support data manually" & vbCrLf
                            If OptAskToContinueB Then
                                MsgBox(MSSG, vbOKOnly, MyProgName & ": WARNING")
                            End If
                        Else
                            MSSG = "Solver optimized slab section for support " & iSPo & vbCrLf & MSSG
                            If OptAskToContinueB Then
                                MsgBox(MSSG, vbOKOnly, MyProgName & ": Slab Section Optimization")
                            End If
                        End If
                        MSSGS = MSSG
                    Catch ex As Exception
                        If OptAskToContinueB Then
                            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": CONCRETE REDESIGN ERROR")
                        Else
                            MSSGS = "Concrete slab redesign error for support " & iSPo & ": " & ex.Message & vbCrLf
                        End If
                    End Try
                End If
            Case 4
                MSSG = "Fixed supports can not be redesigned " & iSPo & vbCrLf
                If OptAskToContinueB Then
                    MsgBox(MSSG, vbOKOnly, MyProgName & ": MESSAGE ")
                End If
                MSSGS = MSSG
            Case 5
                MSSG = "Spring supports can not be redesigned " & iSPo & vbCrLf
                If OptAskToContinueB Then
                    MsgBox(MSSG, vbOKOnly, MyProgName & ": MESSAGE")
                End If
                MSSGS = MSSG

            Case 6
                MSSG = "Waler support optimization"
                Dim v As New WaleSupport
                v.OptimizeWalerSupport(P3.DesignSections, nDES, iSPo, P3)
                MSSGS = MSSG
        End Select
        If Not MSSGS = "" Then
            ECHO = ECHO & MSSGS
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the stage-list overload, using the stages of DS.Staging(Windex).
    ''' </summary>
    Sub Redesign_Wall_DetCriticalFull(ByRef MyW As WallResults, ByRef DS As DesignSection,
                                     ByRef MmaxR() As Double, ByRef MmaxL() As Double,
                                     ByRef PmaxR() As Double, ByRef PmaxL() As Double,
                                     ByRef iCritL() As Integer, ByRef iCritR() As Integer,
                                     ByRef nCritL() As Integer, ByRef nCritR() As Integer, ByRef SL_Index() As Integer, ByRef Windex As Integer, ByRef Wsec As Wall, ByRef MyI As ProjectInformation)
        Redesign_Wall_DetCriticalFull(MyW, DS.Staging(Windex).S, MmaxR, MmaxL, PmaxR, PmaxL, iCritL, iCritR, nCritL, nCritR, SL_Index, Wsec, MyI)
    End Sub

    ''' <summary>
    ''' Finds, for each slab zone of the wall, the node and stage with the governing positive and
    ''' the governing negative moment. Without multiple slabs, or when WallUsesRConcrete returns
    ''' False, there is one zone, 0, and MOD_Walls.Redesign_Wall_DetCritical does the search.
    ''' Otherwise every node is scanned over every stage. Results go to the ByRef arrays, resized
    ''' here to one entry per zone; moments are returned as magnitudes and P keeps its sign.
    ''' </summary>
    Sub Redesign_Wall_DetCriticalFull(ByRef MyW As WallResults, ByRef ST As List(Of Stage),
                                     ByRef MmaxR() As Double, ByRef MmaxL() As Double,
                                     ByRef PmaxR() As Double, ByRef PmaxL() As Double,
                                     ByRef iCritL() As Integer, ByRef iCritR() As Integer,
                                     ByRef nCritL() As Integer, ByRef nCritR() As Integer, ByRef SL_Index() As Integer, ByRef MyWsec As Wall, ByRef MyI As ProjectInformation)
        Dim i, j As Integer, nmaxSU As Integer = 0, N As Integer
        Dim s As Double
        Dim UsesR, UseElems As Boolean, minDS As Double
        ' nmaxSU stays 0 and UsesR stays False unless the wall is reinforced concrete with
        ' UseMultipleSlabs set. In that case there is one zone per Diaphragm entry.
        If WallUsesRConcrete(MyWsec, UseElems, minDS, MyI) Then
            If MyWsec.UseMultipleSlabs Then
                nmaxSU = UBound(MyWsec.Diaphragm)
                UsesR = True
            End If
        End If
        ' ReDim clears SL_Index. Only entries for zones reached in the node scan are set.
        ReDim SL_Index(nmaxSU)
        Dim MmaxLo(nmaxSU), MmaxRo(nmaxSU) As Double
        Dim PmaxLo(nmaxSU), PmaxRo(nmaxSU) As Double
        Dim nCritLo(nmaxSU), nCritRo(nmaxSU), iCritLo(nmaxSU), iCritRo(nmaxSU) As Integer
        Dim prsMRAT(nmaxSU), pllMRAT(nmaxSU) As Double
        Dim LSTG As Integer = ST.Count - 1

        If UsesR = False Then
            MOD_Walls.Redesign_Wall_DetCritical(MyW, ST, MmaxRo(0), MmaxLo(0), PmaxRo(0), PmaxLo(0), 0, 0, iCritLo(0), _
                                  iCritRo(0), nCritLo(0), nCritRo(0))
        Else
            N = MyW.Nd
            ' j starts at the first node with a non-negative slab index. If no node has one, j
            ' stays 0.
            For i = 0 To N
                If MyW.RES.SlabIndex(i) >= 0 Then
                    j = MyW.RES.SlabIndex(i)
                    Exit For
                End If
            Next
            s = 0
            ' j only moves up. When a node's slab index exceeds j, j takes that index and SL_Index
            ' records it, and nodes with a smaller index count toward the current j. Slab indices
            ' 0,0,1,1,2 along the nodes give zones 0, 1 and 2.
            For i = 0 To MyW.Nd
                If MyW.RES.SlabIndex(i) > j Then
                    j = MyW.RES.SlabIndex(i)
                    SL_Index(j) = MyW.RES.SlabIndex(i)
                End If
                For k = 0 To LSTG
                    ' Stages are checked in order, and a stage where the node lies outside the
                    ' active wall range is skipped for that node. Later stages are still
                    ' examined for it.
                    If MyW.RES.EL(i) > ST(k).WallTopActive OrElse MyW.RES.EL(i) < ST(k).WallBottomActive Then Continue For
                    ' Left side: the ratio M / MultL is compared with the tracker, which starts at
                    ' 0, so only positive ratios can be chosen. M = 120 and MultL = 100 give 1.2,
                    ' which replaces an earlier 0.9 and records this node, stage, P and M.
                    If MyW.RES.MultL(i, k) <> 0 Then
                        s = MyW.RES.M(i, k) / MyW.RES.MultL(i, k)
                        If s > prsMRAT(j) Then
                            prsMRAT(j) = s
                            iCritLo(j) = i
                            nCritLo(j) = k
                            PmaxLo(j) = MyW.RES.P(i, k)
                            MmaxLo(j) = MyW.RES.M(i, k)
                        End If
                    End If
                    ' The right side mirrors the left using the minimum ratio, so only negative
                    ' ratios count: M = -80 with MultR = 100 gives -0.8, chosen over -0.5.
                    If MyW.RES.MultR(i, k) <> 0 Then
                        s = MyW.RES.M(i, k) / MyW.RES.MultR(i, k)
                        If s < pllMRAT(j) Then
                            pllMRAT(j) = s
                            iCritRo(j) = i
                            nCritRo(j) = k
                            PmaxRo(j) = MyW.RES.P(i, k)
                            MmaxRo(j) = MyW.RES.M(i, k)
                        End If
                    End If
                    ' With zero capacity there is no ratio, so the raw moment is compared with the
                    ' one recorded: the largest wins on the left and the smallest on the right.
                    ' These tests run after the ratio tests, so such an entry can replace a pick
                    ' made by ratio.
                    If MyW.RES.MultL(i, k) = 0 Then
                        If MyW.RES.M(i, k) > MmaxLo(j) Then
                            iCritLo(j) = i
                            nCritLo(j) = k
                            PmaxLo(j) = MyW.RES.P(i, k)
                            MmaxLo(j) = MyW.RES.M(i, k)
                        End If
                    End If
                    If MyW.RES.MultR(i, k) = 0 Then
                        If MyW.RES.M(i, k) < MmaxRo(j) Then
                            iCritRo(j) = i
                            nCritRo(j) = k
                            PmaxRo(j) = MyW.RES.P(i, k)
                            MmaxRo(j) = MyW.RES.M(i, k)
                        End If
                    End If
                Next
            Next i
        End If
        ' The outputs are resized to the zone count and filled from the working arrays. Abs turns
        ' the right-side pick, found as the most negative moment, into a positive magnitude.
        ReDim iCritL(nmaxSU), iCritR(nmaxSU), nCritL(nmaxSU), nCritR(nmaxSU)
        ReDim MmaxL(nmaxSU), MmaxR(nmaxSU)
        ReDim PmaxL(nmaxSU), PmaxR(nmaxSU)
        For j = 0 To nmaxSU
            iCritL(j) = iCritLo(j)
            nCritL(j) = nCritLo(j)
            PmaxL(j) = PmaxLo(j)
            MmaxL(j) = Abs(MmaxLo(j))
            iCritR(j) = iCritRo(j)
            nCritR(j) = nCritRo(j)
            PmaxR(j) = PmaxRo(j)
            MmaxR(j) = Abs(MmaxRo(j))
        Next

    End Sub

    ''' <summary>
    ''' Redesigns one design section: all supports first, then shear reinforcement of the left wall
    ''' and, when it is a different wall section, of the right one. It then passes wall section
    ''' materials to every design section. With On Error Resume Next a failing statement is skipped,
    ''' later steps still run, and no error reaches the caller.
    ''' </summary>
    Public Sub Redesign_DesignSection_All(ByRef DS As DesignSection, ByRef DP As DEEP_Redesign, ByRef nDES As Integer, ByRef ECHO As String, ByRef P3 As Project3D_Deep, ByVal AutomaticallySelect As Boolean)
        On Error Resume Next
        Redesign_All_Supports(DS, DP, nDES, ECHO, P3, AutomaticallySelect)
        Dim UseRightWall As Boolean = False
        ' The right wall is handled only when enabled and when its wall index differs from the
        ' left's; with the same index, the left pass already covers that wall section.
        If DS.UseRightWall Then
            If DS.MyWallIndex(0) <> DS.MyWallIndex(1) Then
                UseRightWall = True
            End If
        End If
        ' Both heading lines are added before either shear pass, so the right heading comes before
        ' the left wall's shear output in ECHO.
        ECHO = ECHO & "LEFT WALL OPTIMIZATION" & vbCrLf
        If UseRightWall Then
            ECHO = ECHO & "RIGHT WALL OPTIMIZATION" & vbCrLf
        End If
        ' isWallElementB is False in both calls.
        Redesign_WallShearReinforcement(P3.DesignSections, nDES, 0, False, ECHO, P3)
        If UseRightWall Then
            Redesign_WallShearReinforcement(P3.DesignSections, nDES, 1, False, ECHO, P3)
        End If
        ' DS is refreshed first, then every other section in P3 except index nDES. The current
        ' section is therefore not handled twice when DS is P3.DesignSections(nDES).
        DS.PassToDS_WallSec_Mat(P3.Steel, P3.RebarSteel, P3.Concrete, P3)
        For i = 0 To P3.DesignSections.GetUpperBound(0)
            If i <> nDES Then
                P3.DesignSections(i).PassToDS_WallSec_Mat(P3.Steel, P3.RebarSteel, P3.Concrete, P3)
            End If
        Next
        ' Called last, once every section has received the wall section data.
        ResetCalculatedDesignSection(P3.DesignSections)
    End Sub

    ''' <summary>
    ''' Redesign critical support or all supports!
    ''' </summary>
    Public Sub Redesign_All_Supports(ByRef DS As DesignSection, ByRef DP As DEEP_Redesign, ByRef nDES As Integer, ByRef ECHO As String, ByRef P3 As Project3D_Deep, ByVal AutomaticallySelect As Boolean)
        'OPTIMIZE ALL SECTIONS

        Dim MSSG As String = ""
        ' Sect is the start row of the duplicate scan and begins at 0. Supports with the same Type
        ' and Index are redesigned once, through the first of each group, and then every tieback
        ' gets a geotechnical pass.
        Dim Sect As Integer
        If Not DS.Supports.Count = 0 Then
            Dim eiTmax As Integer = DS.Supports.Count - 1
            Dim SPT(eiTmax) As Integer
            Dim Index(eiTmax) As Integer
            Dim ListIndex(eiTmax) As Integer
            Dim iSp, iSp1 As Integer
            ' ListIndex keeps each entry's original support number, so after removals the
            ' remaining entries still name the right support.
            For iSp = 0 To eiTmax
                ListIndex(iSp) = iSp
                SPT(iSp) = DS.Supports(iSp).Type
                Index(iSp) = DS.Supports(iSp).Index
            Next
Cont:
            ' Pairwise scan for duplicates. On a match the later entry is removed from all three
            ' arrays together. Sect is set to the outer row and the scan restarts there, because
            ' removal shifts later entries down. Types 1,1,0 with indices 3,3,2 leave ListIndex 0
            ' and 2.
            For iSp = Sect To SPT.GetUpperBound(0) - 1
                For iSp1 = iSp + 1 To SPT.GetUpperBound(0)
                    If SPT(iSp) = SPT(iSp1) AndAlso Index(iSp) = Index(iSp1) Then
                        Array_RemoveItem(SPT, iSp1)
                        Array_RemoveItem(ListIndex, iSp1)
                        Array_RemoveItem(Index, iSp1)
                        Sect = iSp
                        GoTo Cont
                    End If
                Next
            Next
            eiTmax = SPT.GetUpperBound(0)
            For iSp = 0 To eiTmax
                MSSG = ""
                ' Each redesign writes to a fresh MSSG, passed as RedesignSupport's ECHO, with
                ' prompts off. The result is then added to ECHO under a header that names the
                ' support.
                RedesignSupport(P3.DesignSections, nDES, ListIndex(iSp), False, MSSG, False, P3, AutomaticallySelect)
                ECHO = ECHO & "Support " & ListIndex(iSp) & " optimization results: " & vbCrLf
                ECHO = ECHO & MSSG & vbCrLf
            Next

            For iSp = 0 To DS.Supports.Count - 1
                ' This pass covers every support, not only the deduplicated list. Type 0 supports
                ' with a negative WallIndexEnd get a geotechnical redesign of Lfix.
                If DS.Supports(iSp).Type = 0 And DS.Supports(iSp).WallIndexEnd < 0 Then
                    ' Lfix is saved first so the report can show it beside the new value.
                    Dim OLD = P3.DesignSections(nDES).Supports(iSp).Lfix
                    Dim FIC(), FDS() As Integer
                    Dim u As Boolean
                    ' An exception from the geotechnical redesign counts as False, so that support
                    ' is left out of the report and the loop goes on.
                    Try
                        u = Tieback.Redesign_TiebackSupportGEO(iSp, nDES, P3.Tiebacks, P3.Borings(P3.DesignSections(nDES).BoringIndex), P3.GeneralInfo, FIC, FDS, P3.Soils, P3.DesignSections, True, True,
                                                               P3)
                    Catch ex As Exception
                        u = False
                    End Try
                    If u Then
                        ' FIC and FDS come back in parallel, each pair naming a changed support
                        ' and its design section, and the new Lfix is read from that section.
                        For j = 0 To FIC.GetUpperBound(0)
                            ECHO = ECHO & "Tieback support " & FIC(j) & ", Design section: " & FDS(j) &
                                               ", Initial Lfix= " & Math.Round(OLD, 3) & P3.GeneralInfo.UnitL & ", new fixed length: " & P3.DesignSections(FDS(j)).Supports(FIC(j)).Lfix & " " & P3.GeneralInfo.UnitL & vbCrLf
                        Next
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Redesign critical support or all supports!
    ''' </summary>
    Public Sub Redesign_All_SupportsChangeSections(ByRef DS As DesignSection, ByRef DP As DEEP_Redesign, ByRef nDES As Integer, ByRef ECHO As String, ByRef P3 As Project3D_Deep, ByRef MyTiebacks() As Tieback, ByRef MyStruts As List(Of Strut), ByVal AutomaticallySelect As Boolean)
        'OPTIMIZE ALL SECTIONS

        Dim MSSG As String = ""
        ' Same deduplication and two passes as Redesign_All_Supports, but on DS alone with the
        ' caller's tieback and strut lists. It calls RedesignSupportSingleDS and
        ' Redesign_TiebackSupportGEOSingleDS, and only support numbers come back in FIC.
        Dim Sect As Integer
        If Not DS.Supports.Count = 0 Then
            Dim eiTmax As Integer = DS.Supports.Count - 1
            Dim SPT(eiTmax) As Integer
            Dim Index(eiTmax) As Integer
            Dim ListIndex(eiTmax) As Integer
            Dim iSp, iSp1 As Integer
            For iSp = 0 To eiTmax
                ListIndex(iSp) = iSp
                SPT(iSp) = DS.Supports(iSp).Type
                Index(iSp) = DS.Supports(iSp).Index
            Next
Cont:
            For iSp = Sect To SPT.GetUpperBound(0) - 1
                For iSp1 = iSp + 1 To SPT.GetUpperBound(0)
                    If SPT(iSp) = SPT(iSp1) AndAlso Index(iSp) = Index(iSp1) Then
                        Array_RemoveItem(SPT, iSp1)
                        Array_RemoveItem(ListIndex, iSp1)
                        Array_RemoveItem(Index, iSp1)
                        Sect = iSp
                        GoTo Cont
                    End If
                Next
            Next
            eiTmax = SPT.GetUpperBound(0)
            For iSp = 0 To eiTmax
                MSSG = ""
                RedesignSupportSingleDS(DS, ListIndex(iSp), False, MSSG, False, P3, MyTiebacks, MyStruts, nDES, AutomaticallySelect)
                ECHO = ECHO & "Support " & ListIndex(iSp) & " optimization results: " & vbCrLf
                ECHO = ECHO & MSSG & vbCrLf
            Next

            For iSp = 0 To DS.Supports.Count - 1
                If DS.Supports(iSp).Type = 0 And DS.Supports(iSp).WallIndexEnd < 0 Then
                    ' OLD is read from P3.DesignSections(nDES) and the new value from DS, so both
                    ' must be the same section for the report to compare like with like.
                    Dim OLD = P3.DesignSections(nDES).Supports(iSp).Lfix
                    Dim FIC() As Integer
                    Dim u As Boolean
                    Try
                        u = Tieback.Redesign_TiebackSupportGEOSingleDS(iSp, nDES, MyTiebacks, P3.Borings(DS.BoringIndex), P3.GeneralInfo, FIC, P3.Soils, DS, True, True, P3)
                    Catch ex As Exception
                        u = False
                    End Try
                    If u Then
                        For j = 0 To FIC.GetUpperBound(0)
                            ECHO = ECHO & "Tieback support " & FIC(j) & ", " &
                                               " Initial Lfix= " & Math.Round(OLD, 3) & P3.GeneralInfo.UnitL & ", new fixed length: " & DS.Supports(FIC(j)).Lfix & " " & P3.GeneralInfo.UnitL & vbCrLf
                        Next
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds the critical shear for wall iW of section iD. It then redesigns shear reinforcement of
    ''' the governing wall when that wall is reinforced concrete with an existing shear area.
    ''' DetermineCriticalWallOrWallementShear fills the critical indices and shears by reference.
    ''' </summary>
    Public Sub Redesign_WallShearReinforcement(ByRef DS() As DesignSection, iD As Integer, ByRef iW As Integer, ByRef isWallElementB As Boolean, ByRef ECHO As String, ByRef P3 As Project3D_Deep)
        Dim MvA() As Integer, Mva0() As Integer, MyMv() As Boolean
        'CHECK IF WALLS USES PLAIN CON AND IF SHEAR REINFORCEMENT IS USED
        Dim dir = DS(iD).Staging(iW).Wres.RES.i_STRmaxV

        'Resolves the case when a concrete wall is changed to a steel wall.
        'Shear reinforcement has to be determined.
        'Send the critical shear
        Dim Wcriti, Stgcriti, WLcriti As Integer
        Dim MaxVLcr, MaxVcr As Double, isWallLinedB As Boolean
        Dim DSLcriti, DSCriti, WallLindex As Integer
        Dim xrx, UsesElems As Boolean

        DetermineCriticalWallOrWallementShear(iW, iD, isWallElementB, dir, DS, Mva0, MvA, MyMv, _
                                              MaxVLcr, WallLindex, DSLcriti, xrx, Wcriti, MaxVcr, DSCriti, Stgcriti, isWallLinedB, WLcriti)

        ' W is first taken at the critical section and stage so WallUsesRConcrete can test it and
        ' return ShearA.
        Dim W As Wall = DS(DSCriti).GetWallSection(Stgcriti, P3)
        Dim ShearA As Double
        Dim prx = WallUsesRConcrete(W, UsesElems, ShearA, DS(DSCriti).ProjectInfo)

        'Infill criti with critical shear 
        Dim iCriti As Integer = DSCriti
        Dim iCswci As Integer = Stgcriti
        ' The wall-element result governs only when MaxVLcr exceeds MaxVcr, and a tie keeps the
        ' wall result. WallLindex and DSLcriti then replace the section and stage indices.
        If MaxVcr < MaxVLcr Then
            iCriti = WallLindex
            iCswci = DSLcriti
        End If
        If prx = True Then
            ' A zero or negative ShearA ends the method with a note in ECHO asking for an initial
            ' shear reinforcement.
            If ShearA <= 0 Then
                ECHO = ECHO & " Wall using concrete does not have initial shear area. To use the optimization routine, please start with an initial assumption of shear reinforcement." & vbCrLf
                Exit Sub
            Else
                ' W is fetched again at the chosen indices, and the second overload receives that
                ' section's staging results.
                W = DS(iCriti).GetWallSection(iCswci, P3)
                Redesign_WallShearReinforcement(W, DS(iCriti).ProjectInfo, DS(iCriti), iCswci, ECHO, DS(iCriti).Staging(iCswci).Wres, P3)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Proposes stirrup bar and spacing pairs for a wall section and writes the user's pick into
    ''' P3.WallSections. Only concrete types 0, 2 and 3 with reinforcement and not plain concrete,
    ''' or steel type 4, go on; others return unchanged. The target area per length comes from the
    ''' current bar and spacing scaled by STRmaxV. Each candidate pair that supplies more than the
    ''' target is listed in ascending order of area.
    ''' </summary>
    Public Sub Redesign_WallShearReinforcement(ByRef Wsec As Wall, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef iW As Integer, ByRef ECHO As String, ByRef W As WallResults, ByRef P3 As Project3D_Deep)
        'CHECK IF THE WALL IS SHEARED
        Dim Sheared As Boolean = False
        Select Case Wsec.WallType
            Case 0, 2, 3    'Concrete
                If Wsec.UseReinforcement Then
                    If Not Wsec.UsePlainConcrete Then
                        Sheared = True
                    End If
                End If
            Case 4  'STEEL. Shear reinforcement for steel walls
                Sheared = True
        End Select
        If Sheared Then
            ' Provided area per length: the bar area is doubled for concrete, or scaled by Bf / Sh
            ' for steel, then divided by Sv * ConvDX. With ConvDX = 1, a bar of 0.2 doubled to 0.4
            ' at Sv = 12 gives 0.0333.
            Dim Ast As Double = Wsec.Diaphragm(0).Rv.Ast
            Dim AstDes, MyAstDes, AstOptA As Double
            AstOptA = W.RES.Shear_ShearAreaProvided
            Select Case Wsec.WallType
                Case 0, 2, 3    'Concrete
                    Ast *= 2
                Case 4  'STEEL. Shear reinforcement for steel walls
                    Sheared = True
                    Ast *= Wsec.Diaphragm(0).Bf / Wsec.Diaphragm(0).Sh
            End Select

            Ast *= 1 / (Wsec.Diaphragm(0).Sv * MyI.ConvDX)
            Dim Vdes As Double = W.RES.STRmaxV
            ' The target is the provided area scaled by STRmaxV with a 4% margin, and never below
            ' the code minimum. With STRmaxV = 0.9: 0.0333 * 0.9 * 1.04 = 0.0312.
            AstDes = Ast * Vdes * 1.04
            AstDes = Max(AstDes, W.RES.Shear_MinShearAreaCode)

            ' Candidate spacings must lie within these result limits, ends included.
            Dim Sminz As Double = W.RES.Shear_MinSpaceV
            Dim Smaxz As Double = W.RES.Shear_MaxSpaceV


            Dim SVz(3) As Double
            Dim SRebars(2) As Rebar
            Dim Sz(), RTot() As Double
            Dim RvZ() As Rebar
            ' Unit system 1 uses four fixed spacings and # bars. Any other system uses D bars and
            ' spacings scaled by l.
            If MyI.UnitSystem = 1 Then
                SVz(0) = 4
                SVz(1) = 6
                SVz(2) = 8
                SVz(3) = 12
                SRebars(0) = RebarFrom(Rebars, "#4")
                SRebars(1) = RebarFrom(Rebars, "#5")
                SRebars(2) = RebarFrom(Rebars, "#6")
            Else
                ' l is an Integer, so the ratio of the two Dx factors is rounded. For UnitSystem 2
                ' both factors are the same entry, so l is 1 and the spacings are 10, 12.5, 15 and
                ' 30.
                Dim l As Integer = UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                SVz(0) = 10 * l
                SVz(1) = 12.5 * l
                SVz(2) = 15 * l
                SVz(3) = 30 * l
                SRebars(0) = RebarFrom(Rebars, "D8")
                SRebars(1) = RebarFrom(Rebars, "D10")
                SRebars(2) = RebarFrom(Rebars, "D12")
            End If

            Dim iO As Integer = -1

            ' Each spacing in range is paired with each bar of at least Shear_MinSize diameter.
            ' The pair's area per length is computed like the provided one, and only pairs
            ' strictly above the target are kept.
            For i = 0 To SVz.GetUpperBound(0)
                If SVz(i) >= Sminz AndAlso SVz(i) <= Smaxz Then
                    For j = 0 To SRebars.GetUpperBound(0)
                        If SRebars(j).D >= W.RES.Shear_MinSize Then
                            MyAstDes = SRebars(j).Ast
                            Select Case Wsec.WallType
                                Case 0, 2, 3     'Concrete
                                    MyAstDes *= 2
                                Case 4  'STEEL. Shear reinforcement for steel walls
                                    Sheared = True
                                    MyAstDes *= Wsec.Diaphragm(0).Bf / Wsec.Diaphragm(0).Sh
                            End Select
                            MyAstDes *= 1 / (SVz(i) * MyI.ConvDX)
                            If MyAstDes > AstDes Then
                                iO += 1
                                ReDim Preserve Sz(iO)
                                ReDim Preserve RvZ(iO)
                                ReDim Preserve RTot(iO)
                                Sz(iO) = SVz(i)
                                RvZ(iO) = SRebars(j)
                                RTot(iO) = MyAstDes
                            End If
                        End If
                    Next
                End If
            Next
            ' iO is the index of the last kept candidate. A value of -1 means none qualified, and
            ' nothing is shown or changed.
            If iO >= 0 Then
                If iO > 0 Then
                    ' Exchange sort on RTot. Spacing and bar move with each swap so the three
                    ' arrays stay aligned, leaving the smallest sufficient area first.
                    For i = 0 To iO - 1
                        For k = i + 1 To iO
                            If RTot(k) < RTot(i) Then
                                SwapValues(RTot(i), RTot(k))
                                SwapValues(Sz(i), Sz(k))
                                Dim RvT As Rebar = RvZ(i)
                                RvZ(i) = RvZ(k)
                                RvZ(k) = RvT
                            End If
                        Next
                    Next
                    ' More than eleven candidates are cut to the eleven smallest areas.
                    If iO > 10 Then
                        iO = 10
                        ReDim Preserve Sz(10)
                        ReDim Preserve RvZ(10)
                        ReDim Preserve RTot(10)
                    End If
                End If

                ' Each line shown to the user gives the bar, its area, the spacing and the total
                ' shear area per length, rounded with the project's settings.
                Dim strlist(iO) As String
                For i = 0 To iO
                    strlist(i) = "Bar: " & RvZ(i).Name & ", Ast= " & RvZ(i).Ast & P3.GeneralInfo.UnitA & ", @Sv= " & Math.Round(Sz(i), 3) & P3.GeneralInfo.UnitD & ", Total shear area Av= " & Math.Round(RTot(i), P3.GeneralInfo.RoundA) & P3.GeneralInfo.UnitA & "/" & P3.GeneralInfo.UnitL
                Next
                Dim intList(iO) As Integer
                For i = 0 To iO
                    intList(i) = i
                Next

                ' intList maps list position to candidate index one to one. MyVAL is the chosen
                ' position, and a negative value means nothing was picked.
                Dim FF As New FRM_OptimizeSlabsSelect(intList, RTot, strlist)
                Dim po As Integer = If(FF.MyVAL >= 0, intList(FF.MyVAL), -1)

                ' The pick is written to Diaphragm(0) of the wall section that DS.MyWallIndex(iW)
                ' points to, so every design section using that wall section sees the new Sv and
                ' Rv.
                If po >= 0 Then
                    P3.WallSections(DS.MyWallIndex(iW)).Diaphragm(0).Sv = Sz(po)
                    P3.WallSections(DS.MyWallIndex(iW)).Diaphragm(0).Rv = RvZ(po)
                    ECHO = ECHO & "Wall section: " & DS.MyWallIndex(iW) & ", name: " & P3.WallSections(DS.MyWallIndex(iW)).Name & ", shear reinforcement optimized" & vbCrLf
                    ECHO = ECHO & "  Shear reinforcement vertical spacing: " & Math.Round(Sz(po), 3) & P3.GeneralInfo.UnitD & ", rebar: " & RvZ(po).Name & vbCrLf
                End If

            End If
        End If
    End Sub

#End Region
End Module
