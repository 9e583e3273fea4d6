' Serializes a wale segment's analysis results into an open XmlWriter. It writes one element named
' by GENNAME that carries the segment ID, the waler's coordinate and length arrays, and its
' overall maxima, followed by one child element per analysis stage. Each stage child holds scalar
' maxima, per-element result arrays and an optional nested result block written by MOD_XmlResults.
' Every element opened here is also closed here, so the caller only needs the writer positioned
' where a new element is allowed.
Imports System.Drawing.Drawing2D
Imports HelixPile.MOD_Wales3D
Imports OpenTK.Graphics
Imports Elegant.Ui
Imports GMap.NET.MapProviders

Imports ZedGraph
Imports Clipper2Lib
Imports System.Windows.Forms
Imports dxfWriterLib_2010


Imports System
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Imports DevExpress.Spreadsheet.Model
Imports OpenTK.Graphics.OpenGL
Imports OpenTK
Imports MathNet.Numerics

Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double

Imports netDxf.Entities
Imports netDxf.Tables
Imports Vector = netDxf.Vector3
Imports HelixPile.VectorExtensions
Imports Elegant.Ui.Wizard
Imports System.Windows.Controls

Imports netDxf.Blocks
Imports System.Windows.Forms.DataVisualization.Charting

Imports netDxf
Imports netDxf.Units

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment
        ''' <summary>
        ''' Εγγραφή Αποτελεσμάτων ανάλυσης
        ''' </summary>
        ''' <param name="wn"></param>
        ''' <param name="ID"></param>
        ''' <param name="GENNAME"></param>
        Sub WriteXMLresults(ByRef wn As Xml.XmlWriter,
ByVal ID As String,
Optional ByRef GENNAME As String = "WalerResults")
            ' GENNAME defaults to WalerResults. The ID becomes an attribute of that element, so
            ' repeated calls with different IDs produce sibling elements that can be told apart.
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            ' Arrays that are Nothing are skipped rather than written empty, so a reader must
            ' treat a missing x, y or l element as Nothing. The last argument here repeats the
            ' element's own name, while the stage arrays below pass "array".
            If MyWaler.x IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "x", MyWaler.x, "x")
            If MyWaler.y IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "y", MyWaler.y, "y")
            If MyWaler.l IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "l", MyWaler.l, "l")

            ' The scalar maxima are written unconditionally, each converted implicitly to its
            ' string form by WriteElementString.
            wn.WriteElementString("iSTRmax", MyWaler.iSTRmax)
            wn.WriteElementString("MMax", MyWaler.MMax)
            wn.WriteElementString("Pmax", MyWaler.Pmax)
            wn.WriteElementString("QLmax", MyWaler.QLmax)
            wn.WriteElementString("StressCheckMax", MyWaler.StressCheckMax)
            wn.WriteElementString("StressCheckMaxM", MyWaler.StressCheckMaxM)
            wn.WriteElementString("StressCheckMaxV", MyWaler.StressCheckMaxV)
            wn.WriteElementString("Vmax", MyWaler.Vmax)
            wn.WriteElementString("Wmax", MyWaler.Wmax)
            If MyWaler.RES IsNot Nothing Then
                ' An empty RES array has an upper bound of -1, so this check writes no stage
                ' elements for it. A null RES is caught by the test above. In either case the
                ' outer element still closes at the end.
                If MyWaler.RES.GetUpperBound(0) >= 0 Then
                    ' SID starts at -1 and is incremented before use, so stages are numbered in
                    ' RES order. With three stages, the ID attributes are 0, 1 and 2, matching
                    ' each stage's array index.
                    Dim SID As Int32 = -1
                    For Each R As WalerBeamStageResults In MyWaler.RES
                        SID += 1
                        wn.WriteStartElement("WalerBeamStageResults")
                        wn.WriteAttributeString("ID", SID)
                        wn.WriteElementString("DYmax", R.DYmax)
                        wn.WriteElementString("ImaxDY", R.ImaxDY)
                        wn.WriteElementString("ImaxM", R.ImaxM)
                        wn.WriteElementString("ImaxV", R.ImaxV)
                        wn.WriteElementString("iSTRmaxM", R.iSTRmaxM)
                        wn.WriteElementString("iSTRmaxV", R.iSTRmaxV)
                        wn.WriteElementString("Mmax", R.Mmax)
                        wn.WriteElementString("Vmax", R.Vmax)
                        wn.WriteElementString("StressCheckMax", R.StressCheckMax)
                        wn.WriteElementString("StressCheckMaxM", R.StressCheckMaxM)
                        wn.WriteElementString("StressCheckMaxV", R.StressCheckMaxV)
                        wn.WriteElementString("QLmax", R.QLmax)
                        wn.WriteElementString("Vmax", R.Vmax)

                        ' Each stage array is emitted only when it is not Nothing, so different
                        ' stages can contain different sets of array elements.
                        If R.DYI IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "DYI", R.DYI, "array")
                        If R.DYJ IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "DYJ", R.DYJ, "array")
                        If R.FS IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "FS", R.FS, "array")
                        If R.Lub IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "Lub", R.Lub, "array")
                        If R.Lux IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "Lux", R.Lux, "array")
                        If R.Luy IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "Luy", R.Luy, "array")
                        If R.MI IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "MI", R.MI, "array")
                        If R.MJ IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "MJ", R.MJ, "array")
                        If R.McapL IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "McapL", R.McapL, "array")
                        If R.McapR IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "McapR", R.McapR, "array")
                        If R.VcapL IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "VcapL", R.VcapL, "array")
                        If R.VcapR IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "VcapR", R.VcapR, "array")
                        If R.PI IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "PI", R.PI, "array")
                        If R.PJ IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "PJ", R.PJ, "array")
                        If R.VI IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "VI", R.VI, "array")

                        If R.VJ IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "VJ", R.VJ, "array")
                        If R.QL IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "QL", R.QL, "array")
                        If R.wi IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "wi", R.wi, "array")
                        If R.wj IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "wj", R.wj, "array")

                        If R.StressCheck IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "StressCheck", R.StressCheck, "array")
                        If R.StressCheckM IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "StressCheckM", R.StressCheckM, "array")
                        If R.StressCheckV IsNot Nothing Then Call WriteDoubleArrayToXM(wn, "StressCheckV", R.StressCheckV, "array")

                        ' The nested result block is written by MOD_XmlResults inside the stage
                        ' element, after all the arrays, with "Array" and "MyXML" passed as names.
                        If R.MyXML IsNot Nothing Then MOD_XmlResults.MyXML_Result.WriteXMLArray(wn, R.MyXML, "Array", "MyXML")

                        ' Closes the stage element opened for this R. Without it, each following
                        ' stage would be nested inside the previous one.
                        wn.WriteEndElement()
                    Next
                End If
            End If

            ' Closes the GENNAME element and returns the writer to the caller's nesting level, so
            ' further sibling elements can follow.
            wn.WriteEndElement()


        End Sub


    End Class

End Module
