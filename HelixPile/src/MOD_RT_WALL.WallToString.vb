' Serializes one retaining wall into a text block. Values on the same line are separated by DIVS,
' and each record line ends with vbCrLf. Each group of fields after the first few lines is written
' only when MyVER reaches that group's threshold, so a reader must test the same thresholds in the
' same order to stay aligned. Repeated items are written in one of two ways: as a count line
' followed by one line per item, or as an XML string closed by a DAGGER_SYMBOL line. As a side
' effect, the function can also set a default name on the wall it is given.
Imports DEVSN
Imports System.Windows.Forms.DataVisualization.Charting

Imports DevExpress.XtraRichEdit.Import.Html
Imports DevExpress.Charts.Model
Imports System.Linq

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' The result is built by repeated concatenation onto the function name. R is taken ByRef, and
    ''' R.Name may be changed further down.
    ''' </summary>
    Public Function RT_WallToString(ByRef R As RT_Wall, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation) As String

        RT_WallToString = ""

        ' The first record holds twelve values: six on this line and six on the next, with the
        ' line ending only after Ys.
        RT_WallToString = RT_WallToString & R.B & DIVS & R.H & DIVS & R.Th & DIVS & R.Tk & DIVS & R.Ts & DIVS & R.Tt & DIVS
        RT_WallToString = RT_WallToString & R.Xh & DIVS & R.Xk & DIVS & R.Xs & DIVS & R.Xt & DIVS & R.Yk & DIVS & R.Ys & vbCrLf
        ' Booleans concatenated with & become the text "True" or "False".
        RT_WallToString = RT_WallToString & R.UseBackSlope & DIVS & R.UseFrontSlope & DIVS & R.UseKey & vbCrLf

        RT_WallToString = RT_WallToString & R.IboTR & DIVS & R.iKey1 & DIVS & R.iKey2 & DIVS & R.iTopL & DIVS & R.iTopR & vbCrLf

        Dim i As Integer, j As Integer, N As Integer


        Try
            ' N is the upper bound, not the count. For four points, N is 3 and four point lines
            ' follow. An empty array also gives -1, the same value the Catch writes when x is
            ' Nothing.
            N = R.x.GetUpperBound(0)
            RT_WallToString = RT_WallToString & N & vbCrLf
            For i = 0 To N

                ' x(i) and y(i) are paired by the same index, so y must have at least as many
                ' entries as x.
                RT_WallToString = RT_WallToString & R.x(i) & DIVS & R.y(i) & vbCrLf

            Next
        Catch ex As Exception
            ' Writes -1 as the count line when reading x fails, so a reader expects no points. Any
            ' point lines already written before the failure stay in the output.
            RT_WallToString = RT_WallToString & -1 & vbCrLf
        End Try

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo dopo Agg 8.062
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MyVER >= 8.062 Then

            Try

                ' Writes five flags on one line.
                RT_WallToString = RT_WallToString & R.UseStem & DIVS & R.UseToe & DIVS & R.UseHeel & DIVS & R.UseDriveAtBackEdge & DIVS & R.DrainBackFace & vbCrLf

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '' solo dopo Agg 8.069
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If MyVER >= 8.069 Then

                    ' Writes one shrinkage bar line: name, diameter, area, spacing and count.
                    RT_WallToString = RT_WallToString + R.REB_Shrink.Name & DIVS

                    RT_WallToString = RT_WallToString & R.REB_Shrink.D & DIVS
                    RT_WallToString = RT_WallToString & R.REB_Shrink.Ast & DIVS
                    RT_WallToString = RT_WallToString & R.REB_ShrinkS & DIVS
                    RT_WallToString = RT_WallToString & R.nRshrink & vbCrLf

                End If
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                N = R.RebarSets.Count - 1

                ' Count minus one is written here, so an empty RebarSets gives -1 and the loop
                ' below does not run. REB_Use, REB, REB_Ast, REB_C, REB_N and REB_S are all read
                ' at index j, so each needs at least RebarSets.Count entries.
                RT_WallToString = RT_WallToString & N & vbCrLf

                For j = 0 To N
                    RT_WallToString = RT_WallToString & R.REB_Use(j) & DIVS
                    RT_WallToString = RT_WallToString + R.REB(j).Name & DIVS
                    RT_WallToString = RT_WallToString & R.REB(j).D & DIVS
                    RT_WallToString = RT_WallToString & R.REB(j).Ast & DIVS
                    RT_WallToString = RT_WallToString & R.REB_Ast(j) & DIVS
                    RT_WallToString = RT_WallToString & R.REB_C(j) & DIVS
                    RT_WallToString = RT_WallToString & R.REB_N(j) & DIVS
                    RT_WallToString = RT_WallToString & R.REB_S(j) & vbCrLf
                Next

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Catch ex As Exception
                ' Any exception in this block appends -1 after whatever text this block had
                ' already written.
                RT_WallToString = RT_WallToString & -1 & vbCrLf
            End Try

        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo per versioni successive alla 8.08
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MyVER >= 8.08 Then

            ' Writes the concrete and steel material indices on one line.
            RT_WallToString = RT_WallToString & R.ConcMatIndex & DIVS & R.ConcSteelIndex & vbCrLf

        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo per versioni successive alla 9.051
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MyVER >= 9.051 Then

            RT_WallToString = RT_WallToString & R.Type & vbCrLf

        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo per versioni dopo la 12.73
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim tempB As Boolean

        If MyVER >= 12.73 Then

            ' tempB stays False unless the general type is GreenRetainingWall. The first value on
            ' the next line therefore records only that one case.
            If R.GeneralType = RT_GeneralType.GreenRetainingWall Then tempB = True

            RT_WallToString = RT_WallToString & tempB & DIVS & R.WidthH & DIVS & R.SpaceH & DIVS & R.Sact & DIVS & R.Spass & vbCrLf

        End If


        ' The default name is set on the caller's wall even when MyVER is below 17.27 and the name
        ' is not written.
        If R.Name = "" Then R.Name = "Gravity wall data"


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo per le versioni da 17.27 in su
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MyVER >= 17.27 Then
            RT_WallToString = RT_WallToString + R.Name + vbCrLf
            RT_WallToString = RT_WallToString & R.useUserPTS & vbCrLf
            ' Unlike the other lists, UserPT is written as its Count. Three points give "3"
            ' followed by three X/Y lines, and an empty list gives "0" with nothing after it.
            RT_WallToString = RT_WallToString & R.UserPT.Count & vbCrLf
            If R.UserPT.Count > 0 Then
                For j = 0 To R.UserPT.Count - 1
                    RT_WallToString = RT_WallToString & R.UserPT(j).X & DIVS & R.UserPT(j).Y & vbCrLf
                Next
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo per le versioni da 20.09 in su
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MyVER >= 20.09 Then
            ' Writes five cap values, each on its own line.
            RT_WallToString = RT_WallToString & R.UseCap & vbCrLf
            RT_WallToString = RT_WallToString & R.h1_cap & vbCrLf
            RT_WallToString = RT_WallToString & R.h2_cap & vbCrLf
            RT_WallToString = RT_WallToString & R.L1_cap & vbCrLf
            RT_WallToString = RT_WallToString & R.L2_cap & vbCrLf
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo per le versioni da 20.11 in su
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MyVER >= 20.11 Then
            ' Writes three cope values, each on its own line.
            RT_WallToString = RT_WallToString & R.CopeTop & vbCrLf
            RT_WallToString = RT_WallToString & R.AngleCope & vbCrLf
            RT_WallToString = RT_WallToString & R.Hcope & vbCrLf
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo per le versioni da 18.14 in su
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MyVER >= 18.14 Then
            ' The blocks are not in ascending version order; for example, 20.09 and 20.11 come
            ' before 18.14. The output order follows the code, and a reader must follow the same
            ' order. GeneralType is written through & and appears as text.
            RT_WallToString = RT_WallToString & R.GeneralType & vbCrLf
            RT_WallToString = RT_WallToString & R.PilesAreFixed & vbCrLf
            RT_WallToString = RT_WallToString & R.AbutmentWidth & vbCrLf

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '' dati dei pali
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            RT_WallToString = RT_WallToString & R.Piles.Count - 1 & vbCrLf                      ''R_Piles
            ' With at least one pile, three things follow the count line: a line holding a single
            ' space, the XML from writePilesXMLString, then a DAGGER_SYMBOL line that closes the
            ' multi-line XML. With no piles, only the -1 count line is written.
            If R.Piles.Count > 0 Then
                RT_WallToString = RT_WallToString + " " + vbCrLf
                RT_WallToString = RT_WallToString + R.writePilesXMLString + vbCrLf
                RT_WallToString = RT_WallToString + DAGGER_SYMBOL + vbCrLf
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo per le versioni da 20.08 in su
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MyVER >= 20.08 Then
            ' Writes six quay values, each on its own line.
            RT_WallToString = RT_WallToString & R.Quay_Nx & vbCrLf
            RT_WallToString = RT_WallToString & R.Quay_Ny & vbCrLf
            RT_WallToString = RT_WallToString & R.Quay_TwallExternal & vbCrLf
            RT_WallToString = RT_WallToString & R.Quay_TwallInternal & vbCrLf
            RT_WallToString = RT_WallToString & R.Quay_Tceiling & vbCrLf
            RT_WallToString = RT_WallToString & R.Quay_Tfloor & vbCrLf
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' solo per le versioni da 20.07 in su
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MyVER >= 20.07 Then
            ' Uses the same layout as the piles: Count minus one on its own line, then, when any
            ' exist, a space line, the XML and the DAGGER_SYMBOL line.
            RT_WallToString = RT_WallToString & R.InfillZones.Count - 1 & vbCrLf                       '' R.InfillZones    
            If R.InfillZones.Count > 0 Then
                RT_WallToString = RT_WallToString + " " + vbCrLf
                RT_WallToString = RT_WallToString + R.WriteInfillZonesXMLstring + vbCrLf
                RT_WallToString = RT_WallToString + DAGGER_SYMBOL + vbCrLf
            End If
        End If
        '' [VERSIONING AGGIORNAMENTO]
        If MyVER >= 20.16 Then
            ' The block XML comes from the shared SegmentalBlock.WriteSegmentBlockXMLstring, which
            ' is given the list, instead of from a member of R. It is wrapped in the same
            ' space-line and DAGGER_SYMBOL framing as the piles and infill zones.
            RT_WallToString = RT_WallToString & R.Blocks.Count - 1 & vbCrLf                       '' R.Blocks    
            If R.Blocks.Count > 0 Then
                RT_WallToString = RT_WallToString + " " + vbCrLf
                RT_WallToString = RT_WallToString + SegmentalBlock.WriteSegmentBlockXMLstring(R.Blocks) + vbCrLf
                RT_WallToString = RT_WallToString + DAGGER_SYMBOL + vbCrLf
            End If
        End If
    End Function

End Module
