' Fills a CPT log sample's depth range, per-interval means and standard deviations, and nested
' MyData readings from one delimited text record, and writes the same values out as an XML
' element. FromString reads values in a fixed order, so the field order in the text must match the
' order of its calls. A version number decides whether the newer trailing fields are present.
' WriteToXML always writes every field, including those that FromString skips for older versions,
' so values not read keep whatever they held before.
Option Explicit On
Imports System.Runtime.CompilerServices

Partial Module MOD_ImportCPT

    Partial Public Class CPTlogPoint

        ''' <summary>
        ''' e1 holds the text, nST is the shared read position passed to every call, and D is the
        ''' field delimiter. CDbl and CInt parse with the current culture, and a field that cannot
        ''' be converted raises an exception partway through, leaving the earlier fields already
        ''' assigned.
        ''' </summary>
        Public Sub FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            '------------------------------------------------------------
            'загрузка данных из строки данных
            '------------------------------------------------------------
            Me.EndDepth = CDbl(GetTextToCharNew(e1, nST, D))
            ' Color and SBTn go through CInt, so a fractional value in these fields is rounded
            ' rather than rejected.
            Me.Color = CInt(GetTextToCharNew(e1, nST, D))
            Me.MeanDr = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanEs = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanFriction = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanG0 = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanGamma = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanIc = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanKsbt = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanM = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanN60 = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanOCR = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanPhi = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanQt = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanSu = CDbl(GetTextToCharNew(e1, nST, D))
            Me.MeanSuRatio = CDbl(GetTextToCharNew(e1, nST, D))
            Me.SBTn = CInt(GetTextToCharNew(e1, nST, D))
            ' SBTnDescription is kept as raw text, so a description containing the delimiter D
            ' would shift every later field.
            Me.SBTnDescription = GetTextToCharNew(e1, nST, D)
            Me.StartDepth = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevDr = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevEs = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevFriction = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevG0 = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevGamma = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevKsbt = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevM = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevN60 = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevOCR = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevPhi = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevQt = CDbl(GetTextToCharNew(e1, nST, D))
            Me.StdDevSu = CDbl(GetTextToCharNew(e1, nST, D))
            ' The last field of the base block ends at vbCr instead of D, so the base values form
            ' one line of the record.
            Me.StdDevSuRatio = CDbl(GetTextToCharNew(e1, nST, vbCr))
            ' Only records of version 12.77 or later carry the extra lines. For example, with
            ' MyVER = 12.5 the reading stops after StdDevSuRatio, and Ko, SVt, Ustatic, SVeffect
            ' and MyData stay unchanged.
            If MyVER >= 12.77 Then
                Me.Ko = CDbl(GetTextToCharNew(e1, nST, D))
                Me.SVt = CDbl(GetTextToCharNew(e1, nST, D))
                Me.Ustatic = CDbl(GetTextToCharNew(e1, nST, D))
                ' SVeffect closes a second line, so these four values have their own line after
                ' the base block.
                Me.SVeffect = CDbl(GetTextToCharNew(e1, nST, vbCr))

                ' The twelve MyData values form a third line, read in alphabetical order of their
                ' names, which differs from the order WriteToXML uses.
                With Me.MyData
                    .Bq = CDbl(GetTextToCharNew(e1, nST, D))
                    .D_u = CDbl(GetTextToCharNew(e1, nST, D))
                    .Fratio = CDbl(GetTextToCharNew(e1, nST, D))
                    .fs = CDbl(GetTextToCharNew(e1, nST, D))
                    .Ic = CDbl(GetTextToCharNew(e1, nST, D))
                    .qc = CDbl(GetTextToCharNew(e1, nST, D))
                    .qt = CDbl(GetTextToCharNew(e1, nST, D))
                    .Q_t = CDbl(GetTextToCharNew(e1, nST, D))
                    .Q_tn = CDbl(GetTextToCharNew(e1, nST, D))
                    .Rf = CDbl(GetTextToCharNew(e1, nST, D))
                    .St = CDbl(GetTextToCharNew(e1, nST, D))
                    ' u2 is the last field, so it ends at vbCr.
                    .u2 = CDbl(GetTextToCharNew(e1, nST, vbCr))
                End With
            End If
        End Sub
        ''' <summary>
        ''' The caller supplies an open writer positioned where a child element may start. The
        ''' writer is left on the same level after this call.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)
            '------------------------------------------------------------
            'выгрузка в xml
            '------------------------------------------------------------
            x.WriteStartElement("CPTlogSample")
            ' ID is written as given and is not checked for uniqueness.
            x.WriteAttributeString("ID", ID)
            ' Numeric values are passed to a String parameter, so each one is converted implicitly
            ' with the current culture's number format. In some cultures that format uses a comma
            ' as the decimal separator.
            x.WriteElementString("StartDepth", Me.StartDepth)
            x.WriteElementString("EndDepth", Me.EndDepth)
            x.WriteElementString("MeanQt", Me.MeanQt)
            x.WriteElementString("StdDevQt", Me.StdDevQt)
            x.WriteElementString("MeanFriction", Me.MeanFriction)
            x.WriteElementString("StdDevFriction", Me.StdDevFriction)
            x.WriteElementString("MeanIc", Me.MeanIc)
            x.WriteElementString("SBTn", Me.SBTn)
            x.WriteElementString("SBTnDescription", Me.SBTnDescription)
            x.WriteElementString("MeanKsbt", Me.MeanKsbt)
            x.WriteElementString("StdDevKsbt", Me.StdDevKsbt)
            x.WriteElementString("MeanN60", Me.MeanN60)
            x.WriteElementString("StdDevN60", Me.StdDevN60)
            x.WriteElementString("MeanEs", Me.MeanEs)
            x.WriteElementString("StdDevEs", Me.StdDevEs)
            x.WriteElementString("MeanDr", Me.MeanDr)
            x.WriteElementString("StdDevDr", Me.StdDevDr)
            x.WriteElementString("MeanPhi", Me.MeanPhi)
            x.WriteElementString("StdDevPhi", Me.StdDevPhi)
            x.WriteElementString("MeanM", Me.MeanM)
            x.WriteElementString("StdDevM", Me.StdDevM)
            x.WriteElementString("MeanG0", Me.MeanG0)
            x.WriteElementString("StdDevG0", Me.StdDevG0)
            x.WriteElementString("MeanSu", Me.MeanSu)
            x.WriteElementString("StdDevSu", Me.StdDevSu)
            x.WriteElementString("MeanSuRatio", Me.MeanSuRatio)
            x.WriteElementString("StdDevSuRatio", Me.StdDevSuRatio)
            x.WriteElementString("MeanOCR", Me.MeanOCR)
            x.WriteElementString("StdDevOCR", Me.StdDevOCR)
            x.WriteElementString("MeanGamma", Me.MeanGamma)
            x.WriteElementString("StdDevGamma", Me.StdDevGamma)
            ' Ko, SVt, Ustatic and SVeffect are written even for samples loaded from pre-12.77
            ' records.
            x.WriteElementString("Ko", Me.Ko)
            x.WriteElementString("SVt", Me.SVt)
            x.WriteElementString("Ustatic", Me.Ustatic)
            x.WriteElementString("SVeffect", Me.SVeffect)

            ' MyData children are written as flat elements whose names carry a "MyData." prefix,
            ' not as a nested element.
            With Me.MyData
                x.WriteElementString("MyData.qc", .qc)
                x.WriteElementString("MyData.fs", .fs)
                x.WriteElementString("MyData.qt", .qt)
                x.WriteElementString("MyData.u2", .u2)
                x.WriteElementString("MyData.Rf", .Rf)
                x.WriteElementString("MyData.Q_t", .Q_t)
                x.WriteElementString("MyData.Q_tn", .Q_tn)
                x.WriteElementString("MyData.D_u", .D_u)
                x.WriteElementString("MyData.Bq", .Bq)
                x.WriteElementString("MyData.Fratio", .Fratio)
                x.WriteElementString("MyData.St", .St)
                x.WriteElementString("MyData.Ic", .Ic)
            End With
            ' This closes only the CPTlogSample element opened at the start of this method.
            x.WriteEndElement()
        End Sub

    End Class

End Module
