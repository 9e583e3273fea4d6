' Loads a Tieback's settings from an XML element by walking its child elements and assigning each
' one's text to the property of the same local name. Option Strict Off lets the text convert
' implicitly to each property's type, so text that cannot convert raises an InvalidCastException
' and stops the read partway. Elements with unrecognised names are ignored, and missing ones leave
' the property as it was, so call it on an object already holding defaults.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports DevEx = DevExpress.XtraEditors

Partial Module MOD_Tiebacks

    Partial Public Class Tieback

        ''' <summary>
        ''' Elements are applied in document order, so where two elements set the same property the
        ''' later one wins.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As XmlNode)
            For Each TB As XmlNode In XL.ChildNodes
                Select Case TB.LocalName
                    Case "Name" : Me.Name = TB.InnerText
                    ' Colours are read as a single integer and decoded with Color.FromArgb into
                    ' alpha, red, green and blue.
                    Case "StrandColor" : Me.StrandColor = Color.FromArgb(CInt(TB.InnerText))
                    Case "FixColor" : Me.FixColor = Color.FromArgb(CInt(TB.InnerText))
                    Case "Fmax" : Me.Fmax = TB.InnerText
                    Case "Fall" : Me.Fall = TB.InnerText
                    Case "FmaxGEO" : Me.FmaxGEO = TB.InnerText
                    Case "FallGEO" : Me.FallGEO = TB.InnerText
                    Case "FSgeo" : Me.FSgeo = TB.InnerText
                    Case "UserGeoCap" : Me.UserGeoCap = TB.InnerText
                    ' Boolean properties accept the text "True" or "False"; numeric text also
                    ' converts, with zero meaning false.
                    Case "IsPressured" : Me.IsPressured = TB.InnerText
                    Case "Pressure" : Me.Pressure = TB.InnerText
                    Case "Efree" : Me.Efree = TB.InnerText
                    Case "Nstrands" : Me.Nstrands = TB.InnerText
                    Case "Dstrand" : Me.Dstrand = TB.InnerText
                    Case "Dinternal" : Me.Dinternal = TB.InnerText
                    Case "Astrand" : Me.Astrand = TB.InnerText
                    Case "Fy" : Me.Fy = TB.InnerText
                    Case "Afree" : Me.Afree = TB.InnerText
                    Case "Efix" : Me.Efix = TB.InnerText
                    Case "Afix" : Me.Afix = TB.InnerText
                    Case "Dfix" : Me.Dfix = TB.InnerText
                    Case "Fc" : Me.Fc = TB.InnerText
                    Case "AllSTR" : Me.AllSTR = TB.InnerText
                    Case "UseDFR_mult" : Me.UseDFR_mult = TB.InnerText
                    Case "DFRmult" : Me.DFRmult = TB.InnerText
                    ' A true UseC_mult maps to adhesion mode 1; a false one changes nothing, and
                    ' an Adhesion_Mode element appearing later overrides either case.
                    Case "UseC_mult" : If TB.InnerText Then Me.Adhesion_Mode = 1
                    Case "Cmult" : Me.Cmult = TB.InnerText
                    Case "UseAdhesionFactors" : Dim b As Boolean = TB.InnerText
                    Case "Adhesion_Mode" : Me.Adhesion_Mode = TB.InnerText
                    Case "Clim1" : Me.Clim1 = TB.InnerText
                    Case "aC1" : Me.aC1 = TB.InnerText
                    Case "Clim2" : Me.Clim2 = TB.InnerText
                    Case "aC2" : Me.aC2 = TB.InnerText
                    Case "UseWire" : Me.UseWire = TB.InnerText
                    Case "UseHelical" : Me.UseHelical = TB.InnerText
                    ' Index values are stored as given; no range check is made on them here.
                    Case "Helical_Index" : Me.Helical_Index = TB.InnerText
                    Case "ConcMatIndex" : Me.ConcMatIndex = TB.InnerText
                    Case "RebarMatIndex" : Me.RebarMatIndex = TB.InnerText
                    Case "BarName" : Me.BarName = TB.InnerText
                    Case "Manufacturer" : Me.Manufacturer = TB.InnerText
                    Case "Telephone" : Me.Telephone = TB.InnerText
                    Case "ManWeb" : Me.ManWeb = TB.InnerText
                    Case "ManCountry" : Me.ManCountry = TB.InnerText
                    Case "Ixx" : Me.Ixx = TB.InnerText
                    Case "Sxx" : Me.Sxx = TB.InnerText
                    Case "Zxx" : Me.Zxx = TB.InnerText
                    Case "MUxx" : Me.MUxx = TB.InnerText
                    Case "VUxx" : Me.VUxx = TB.InnerText
                    Case "Type" : Me.Type = TB.InnerText
                End Select
            Next
        End Sub

    End Class

End Module
