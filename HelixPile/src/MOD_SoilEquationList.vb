''' <summary>
''' Maps integer equation ids to soil-property method citations, groups those ids into per-property
''' lists, builds an equation image path for each id, and reports which kind of field or lab test
''' data each id relies on. Each ReturnListOf...Equations function returns ids, and its ...Describe
''' companion runs every id through ReturnReferenceDescription in the same order, so position i in
''' both lists refers to the same method. The image helpers turn an id into a zero-padded file name
''' under the shared ImgDirectory. EquationUsesTestType classifies ids partly by numeric band, so
''' the grouping of id values into ranges carries meaning beyond the constants themselves.
''' </summary>
Module MOD_SoilEquationList
    ''' <summary>
    ''' Ids are grouped by value: 1 to 8 SPT friction angle, 500 to 502 friction angle from PI,
    ''' 1000s undrained strength, 2000 density, 3000s bond strength, 4000s modulus, 5000s relative
    ''' density, 6000s Reese parameters, 7000 OCR. A new id must be placed with care, because
    ''' EquationUsesTestType treats every value from 500 to 999 as an Atterberg-only method.
    ''' </summary>
    Public Class SoilEquationReferenceList
        ''' <summary>
        ''' These small ids become six-digit image names by zero padding, so this one maps to
        ''' 000001.jpg.
        ''' </summary>
        Public Const SoilFrictionSPT_Parry_1977 As Integer = 1
        Public Const SoilFrictionSPT_Ftc As Integer = 2
        Public Const SoilFrictionSPT_Kullhawy_Chen2007 As Integer = 3
        Public Const SoilFrictionSPT_Peck As Integer = 4
        Public Const SoilFrictionSPT_PILOT As Integer = 5
        Public Const SoilFrictionSPT_CLAYS_Parry_1977 As Integer = 6
        Public Const SoilFrictionSPT_Kullhawy_Mayne1990 As Integer = 7
        Public Const SoilFrictionSPT_Sabatini_2002 As Integer = 8
        ''' <summary>
        ''' The three PI methods sit in the 500 to 999 band, which is the only reason
        ''' EquationUsesTestType reports them as needing Atterberg data; none of them is named
        ''' there.
        ''' </summary>
        Public Const SoilFrictionPI_LowerBound As Integer = 500
        Public Const SoilFrictionPI_Average As Integer = 501
        Public Const SoilFrictionPI_UpperBound As Integer = 502
        Public Const Density_ManualOfEstimatingSoilParameters_Table2_9 As Integer = 2000
        ''' <summary>
        ''' Only 1002 and 1003 are matched by name in EquationUsesTestType; 1000 and 1001 fall
        ''' through to its SPT default.
        ''' </summary>
        Public Const Su_Simplified As Integer = 1000
        Public Const Su_Terzaghi_Peck_1967 As Integer = 1001
        Public Const Su_Ladd_1977_Jamiolkowski_1985 As Integer = 1002
        Public Const Su_Koutsoftas_Ladd_1985 As Integer = 1003
        ''' <summary>
        ''' None of the bond ids is matched in EquationUsesTestType, so each reports SPT as its test
        ''' type.
        ''' </summary>
        Public Const BOND_FHWA_2003_GRAVITY_ANCHORS As Integer = 3000
        Public Const BOND_BUSTAMANTE_GRAVITY_ANCHORS As Integer = 3001
        Public Const BOND_BUSTAMANTE_PRESSURE_GROUTED As Integer = 3002
        Public Const BOND_XP_94_240_GRAVITY_ANCHORS As Integer = 3003
        Public Const BOND_XP_94_240_PRESSURE_ANCHORS As Integer = 3004
        Public Const BOND_France62_GRAVITY_ANCHORS As Integer = 3005
        Public Const BOND_France62_PRESSURE_ANCHORS As Integer = 3006
        ''' <summary>
        ''' Modulus ids run from 4000 to 4006; their image files are 004000.jpg through 004006.jpg.
        ''' </summary>
        Public Const E_DeepEX_Standard_Approach As Integer = 4000
        Public Const E_Randolph_1981 As Integer = 4001
        Public Const E_Dappolonia_1970 As Integer = 4002
        Public Const E_BowlesSandAndGravel1_1981 As Integer = 4003
        Public Const E_BowlesSandAndGravel2_1981 As Integer = 4004
        Public Const E_BowlesSiltySand_1981 As Integer = 4005
        Public Const E_AASHTO_LRFD8th As Integer = 4006
        Public Const DR_DeepEX As Integer = 5000
        Public Const DR_ManualOfEstimatingSoilParameters As Integer = 5001
        ''' <summary>
        ''' The 6000 band holds Reese lateral-load parameters: strain at 50 percent stress for clays
        ''' and subgrade modulus k for sands.
        ''' </summary>
        Public Const e50_Clays_Reese As Integer = 6000
        Public Const kReese_Sands As Integer = 6001
        Public Const kReese_Sands_DR As Integer = 6002
        Public Const OCR_FHWA_GEC10_LRFD As Integer = 7000
        ''' <summary>
        ''' Unlike the ids above, these test type codes are Shared fields rather than Const, so
        ''' EquationUsesTestType returns whatever values they hold at the moment it runs.
        ''' </summary>
        Public Shared TEST_TYPE_SPT As Integer = 0
        Public Shared TEST_TYPE_CPT As Integer = 1
        Public Shared TEST_TYPE_ATTERBERG As Integer = 2
        Public Shared TEST_TYPE_OCR As Integer = 3
        ''' <summary>
        ''' The trailing backslash is needed because the image helpers concatenate this directly
        ''' with the file name. The path is relative, so file lookups resolve it against the
        ''' process's current directory.
        ''' </summary>
        Public Shared ImgDirectory As String = "TXTdata\Equations\"
        ''' <summary>
        ''' Returns the one-line label shown next to each method in the Describe lists. There is no
        ''' Case Else, so an id not listed here leaves the function result at its default, Nothing.
        ''' </summary>
        Public Shared Function ReturnReferenceDescription(ByVal EQ As Integer) As String
            Select Case EQ
                Case SoilFrictionSPT_Parry_1977
                    ReturnReferenceDescription = GREEK_PHI & " Parry, 1977 (Perko, Helical Pile Design Manual)"
                Case SoilFrictionSPT_Ftc
                    ReturnReferenceDescription = GREEK_PHI & " triaxial compression calibration, FHWA NHI 132031"
                Case SoilFrictionSPT_Kullhawy_Chen2007
                    ReturnReferenceDescription = GREEK_PHI & " Kullhawy, Chen, 2007"
                Case SoilFrictionSPT_Kullhawy_Mayne1990
                    ReturnReferenceDescription = GREEK_PHI & " Kullhawy, Mayne, 1990"
                Case SoilFrictionSPT_Peck
                    ReturnReferenceDescription = GREEK_PHI & " Terzaghi & Peck, 1967"
                Case SoilFrictionSPT_PILOT
                    ReturnReferenceDescription = GREEK_PHI & " FHWA pilot database calibrations"
                Case SoilFrictionSPT_CLAYS_Parry_1977
                    ' The Greek symbol is joined straight to "cv" with no space, unlike the other
                    ' friction labels, so the label reads as a single symbol name.
                    ReturnReferenceDescription = GREEK_PHI & "cv, Parry 1977 for clays"
                Case SoilFrictionSPT_Sabatini_2002
                    ReturnReferenceDescription = GREEK_PHI & " Sabatini et. al, 2002, FHWA NHI-10-106"
                Case SoilFrictionPI_LowerBound
                    ReturnReferenceDescription = GREEK_PHI & "cv, Holtz-Kovac 1991, 1985 for clays vs. PI, lower bound"
                Case SoilFrictionPI_Average
                    ReturnReferenceDescription = GREEK_PHI & "cv, Holtz-Kovac 1991, 1985 for clays vs. PI, average"
                Case SoilFrictionPI_UpperBound
                    ReturnReferenceDescription = GREEK_PHI & "cv, Holtz-Kovac 1991, 1985 for clays vs. PI, upper bound"
                Case Density_ManualOfEstimatingSoilParameters_Table2_9
                    ReturnReferenceDescription = GREEK_GAMMA & " Kullhawy, Mayne, 1990, Table 2-9, pg. 1-54"
                Case Su_Simplified
                    ' The label is display text only; no strength is computed here, and the 0.125
                    ' N ksf figure in it is just the text that is shown.
                    ReturnReferenceDescription = "Su = 0.06 N Pa = 0.125 N (ksf), Kullhawy, Mayne, 1990, Eq 4-59, pg. 4-53"
                Case Su_Terzaghi_Peck_1967
                    ReturnReferenceDescription = "Su (ksf) = 0.13 N, Terzaghi-Peck 1967"
                Case Su_Ladd_1977_Jamiolkowski_1985
                    ReturnReferenceDescription = "Su vs OCR, Ladd 1977, Jamiolkowski 1985"
                Case Su_Koutsoftas_Ladd_1985
                    ReturnReferenceDescription = "Su clays, Koutsoftas & Ladd, 1985, vs. OCR and PI"
                Case E_DeepEX_Standard_Approach
                    ReturnReferenceDescription = "E with standard DeepEX recommendations based on soil type."
                Case E_Randolph_1981
                    ReturnReferenceDescription = "E Randolph, 1981 (Bowles Foundation Manual 1991)"
                Case E_Dappolonia_1970
                    ReturnReferenceDescription = "E (MPa) = 18 + 0.75 N, Sands, D'Appolonia, 1970 (Bowles Foundation Manual 1991)"
                Case E_BowlesSandAndGravel1_1981
                    ReturnReferenceDescription = "E (MPa) = 1.2 (N + 6), Sand & Gravel, Bowles, 1981, Foundation Manual"
                Case E_BowlesSandAndGravel2_1981
                    ReturnReferenceDescription = "E (MPa) = 0.6 (N + 6) for N<15, else 0.6 (N + 6) + 2, Sand & Gravel, Bowles, 1981, Foundation Manual"
                Case E_BowlesSiltySand_1981
                    ReturnReferenceDescription = "E (MPa) = 0.3 (N + 6), Silt, Silty Sand, Bowles, 1981, Foundation Manual"
                Case E_AASHTO_LRFD8th
                    ReturnReferenceDescription = "E AASHTO LRFD 'Bridge Design Manual', 8th Edition, 2017, Table C10.4.6.3.-1"
                Case e50_Clays_Reese
                    ReturnReferenceDescription = GREEK_Epsilon & "50 FHWA/TX-79/38+244-1, Table 4.1"
                Case kReese_Sands
                    ReturnReferenceDescription = "k frictional soils, Reese et. al., 1974"
                Case kReese_Sands_DR
                    ReturnReferenceDescription = "k ,50 FHWA/TX-79/38+244-1, Figure 5.3"
                Case DR_DeepEX
                    ReturnReferenceDescription = "DR, Bowles et. al., DeepEX approach"
                Case DR_ManualOfEstimatingSoilParameters
                    ReturnReferenceDescription = "DR, Manual of Estimating Soil Parameters, Table 2-9, pg. 2-19"
                Case OCR_FHWA_GEC10_LRFD
                    ReturnReferenceDescription = "OCR, FHWA GEC10 2010, LRFD, Equations 13-8 through 13-12"
                ' The bond labels name the anchor type, gravity or pressure grouted, because
                ' several sources supply one curve for each type.
                Case BOND_FHWA_2003_GRAVITY_ANCHORS
                    ReturnReferenceDescription = "Bond strength, FHWA GEC7-2003, FHWA0-IF-03-017, 2003"
                Case BOND_BUSTAMANTE_GRAVITY_ANCHORS
                    ReturnReferenceDescription = "Bond strength, gravity anchors, French T.A. 95 recommendations, 1993"
                Case BOND_BUSTAMANTE_PRESSURE_GROUTED
                    ReturnReferenceDescription = "Bond strength, pressure grouted anchors>PL, French T.A. 95 committee, 1993"
                Case BOND_XP_94_240_GRAVITY_ANCHORS
                    ReturnReferenceDescription = "Bond strength, gravity anchors, French XP P 94-240, 1998"
                Case BOND_XP_94_240_PRESSURE_ANCHORS
                    ReturnReferenceDescription = "Bond strength, pressure grouted anchors>PL, French XP P 94-240, 1998"
                Case BOND_France62_GRAVITY_ANCHORS
                    ReturnReferenceDescription = "Bond strength, gravity anchors, French Fascicule No 62 - Titre V, 1993"
                Case BOND_France62_PRESSURE_ANCHORS
                    ReturnReferenceDescription = "Bond strength, pressure grouted anchors>PL, French Fascicule No 62 - Titre V, 1993"
            End Select
        End Function
        ''' <summary>
        ''' Builds a new list on every call, so a caller may add or remove entries without affecting
        ''' later calls or the other group lists.
        ''' </summary>
        Public Shared Function ReturnListOfDensityEquations() As List(Of Integer)
            Dim A = New List(Of Integer)
            A.Add(Density_ManualOfEstimatingSoilParameters_Table2_9)
            ReturnListOfDensityEquations = A
        End Function
        ''' <summary>
        ''' Order matches ReturnListOfDensityEquations, so a selected index in this label list gives
        ''' back the id at the same index there.
        ''' </summary>
        Public Shared Function ReturnListOfDensityEquationsDescribe() As List(Of String)
            Dim A = New List(Of String)
            Dim B = ReturnListOfDensityEquations()
            For Each I In B
                A.Add(ReturnReferenceDescription(I))
            Next
            ReturnListOfDensityEquationsDescribe = A
        End Function
        ''' <summary>
        ''' Labels follow the order of ReturnListOfElasticityEquations, declared further down;
        ''' reordering that list reorders these labels too.
        ''' </summary>
        Public Shared Function ReturnListOfElasticityEquationsDescribe() As List(Of String)
            Dim A = New List(Of String)
            Dim B = ReturnListOfElasticityEquations()
            For Each I In B
                A.Add(ReturnReferenceDescription(I))
            Next
            ReturnListOfElasticityEquationsDescribe = A
        End Function
        ''' <summary>
        ''' The first eight ids get SPT from EquationUsesTestType and the last three get Atterberg,
        ''' so this one list mixes two input data types.
        ''' </summary>
        Public Shared Function ReturnListOfFrictionEquations() As List(Of Integer)
            ' The SoilFrictionSPT_ constants (1 to 8) come in order by id, not by
            ' declaration: Peck (4) comes before PILOT (5), and Kullhawy_Mayne (7) comes before
            ' Sabatini (8). The PI methods follow in lower, average, upper order.
            Return New List(Of Integer) From {SoilFrictionSPT_Parry_1977, SoilFrictionSPT_Ftc, SoilFrictionSPT_Kullhawy_Chen2007, SoilFrictionSPT_Peck,
                                              SoilFrictionSPT_PILOT, SoilFrictionSPT_CLAYS_Parry_1977, SoilFrictionSPT_Kullhawy_Mayne1990, SoilFrictionSPT_Sabatini_2002,
                                              SoilFrictionPI_LowerBound, SoilFrictionPI_Average, SoilFrictionPI_UpperBound}
        End Function
        ''' <summary>
        ''' Holds one id, so its label list from ReturnListOfe50EquationsDescribe also has exactly
        ''' one entry.
        ''' </summary>
        Public Shared Function ReturnListOfe50equations() As List(Of Integer)
            Return New List(Of Integer) From {e50_Clays_Reese}
        End Function
        ''' <summary>
        ''' Its label companion is ReturnListOfKreeseEquationsDescribe, whose name is spelled
        ''' differently, so search for both spellings when changing either one.
        ''' </summary>
        Public Shared Function ReturnListOfeKreeseEquations() As List(Of Integer)
            Return New List(Of Integer) From {kReese_Sands, kReese_Sands_DR}
        End Function
        ''' <summary>
        ''' Holds one id; 7000 is outside every band that EquationUsesTestType matches, so it
        ''' reports SPT.
        ''' </summary>
        Public Shared Function ReturnListOfOCREquations() As List(Of Integer)
            Return New List(Of Integer) From {OCR_FHWA_GEC10_LRFD}
        End Function
        ''' <summary>
        ''' Six ids in this order. Only ids placed in this list appear in the elasticity label list,
        ''' even when ReturnReferenceDescription and ReturnFullReferenceDescription have text for
        ''' other modulus ids.
        ''' </summary>
        Public Shared Function ReturnListOfElasticityEquations() As List(Of Integer)
            Return New List(Of Integer) From {E_DeepEX_Standard_Approach, E_Randolph_1981,
                                                E_BowlesSandAndGravel1_1981, E_BowlesSandAndGravel2_1981, E_BowlesSiltySand_1981, E_AASHTO_LRFD8th}
        End Function
        ''' <summary>
        ''' Gravity and pressure variants alternate per source after the single FHWA entry; the
        ''' label list mirrors this order entry for entry.
        ''' </summary>
        Public Shared Function ReturnListOfBondEquations() As List(Of Integer)
            Return New List(Of Integer) From {BOND_FHWA_2003_GRAVITY_ANCHORS,
                                                BOND_BUSTAMANTE_GRAVITY_ANCHORS,
                                                BOND_BUSTAMANTE_PRESSURE_GROUTED,
                                                BOND_XP_94_240_GRAVITY_ANCHORS,
                                                BOND_XP_94_240_PRESSURE_ANCHORS,
                                                BOND_France62_GRAVITY_ANCHORS,
                                                BOND_France62_PRESSURE_ANCHORS}
        End Function
        ''' <summary>
        ''' Eleven labels in the id order set by ReturnListOfFrictionEquations, including the three
        ''' PI bounds at the end.
        ''' </summary>
        Public Shared Function ReturnListOfFrictionEquationsDescribe() As List(Of String)
            Dim A = New List(Of String)
            Dim B = ReturnListOfFrictionEquations()
            For Each I In B
                A.Add(ReturnReferenceDescription(I))
            Next
            ReturnListOfFrictionEquationsDescribe = A
        End Function
        ''' <summary>
        ''' Produces one label, built from the Greek epsilon symbol followed by the source table.
        ''' </summary>
        Public Shared Function ReturnListOfe50EquationsDescribe() As List(Of String)
            Dim A = New List(Of String)
            Dim B = ReturnListOfe50equations()
            For Each I In B
                A.Add(ReturnReferenceDescription(I))
            Next
            ReturnListOfe50EquationsDescribe = A
        End Function
        ''' <summary>
        ''' The first two ids report SPT data in EquationUsesTestType, the third OCR, and the fourth
        ''' both Atterberg and OCR, so a caller that collects required tests for this list must
        ''' handle multiple entries for one id.
        ''' </summary>
        Public Shared Function ReturnListOfSuEquations() As List(Of Integer)
            Dim A = New List(Of Integer) From {Su_Simplified, Su_Terzaghi_Peck_1967, Su_Ladd_1977_Jamiolkowski_1985, Su_Koutsoftas_Ladd_1985}
            ReturnListOfSuEquations = A
        End Function
        ''' <summary>
        ''' Four labels, each index lined up with ReturnListOfSuEquations.
        ''' </summary>
        Public Shared Function ReturnListOfSuEquationsDescribe() As List(Of String)
            Dim A = New List(Of String)
            Dim B = ReturnListOfSuEquations()
            For Each I In B
                A.Add(ReturnReferenceDescription(I))
            Next
            ReturnListOfSuEquationsDescribe = A
        End Function
        ''' <summary>
        ''' Calls ReturnListOfeKreeseEquations, so both k methods appear in the same order as that
        ''' list.
        ''' </summary>
        Public Shared Function ReturnListOfKreeseEquationsDescribe() As List(Of String)
            Dim A = New List(Of String)
            Dim B = ReturnListOfeKreeseEquations()
            For Each I In B
                A.Add(ReturnReferenceDescription(I))
            Next
            ReturnListOfKreeseEquationsDescribe = A
        End Function
        ''' <summary>
        ''' Both relative density ids fall outside the matched bands of EquationUsesTestType, so
        ''' each reports SPT.
        ''' </summary>
        Public Shared Function ReturnListOfDREquations() As List(Of Integer)
            Dim A = New List(Of Integer) From {DR_DeepEX, DR_ManualOfEstimatingSoilParameters}
            ReturnListOfDREquations = A
        End Function
        ''' <summary>
        ''' Two labels, DeepEX approach first, then the manual table method.
        ''' </summary>
        Public Shared Function ReturnListOfDREquationsDescribe() As List(Of String)
            Dim A = New List(Of String)
            Dim B = ReturnListOfDREquations()
            For Each I In B
                A.Add(ReturnReferenceDescription(I))
            Next
            ReturnListOfDREquationsDescribe = A
        End Function
        ''' <summary>
        ''' Produces one label for the single OCR method.
        ''' </summary>
        Public Shared Function ReturnListOfOCREquationsDescribe() As List(Of String)
            Dim A = New List(Of String)
            Dim B = ReturnListOfOCREquations()
            For Each I In B
                A.Add(ReturnReferenceDescription(I))
            Next
            ReturnListOfOCREquationsDescribe = A
        End Function
        ''' <summary>
        ''' Seven labels; the three French sources each contribute a gravity and a pressure grouted
        ''' entry.
        ''' </summary>
        Public Shared Function ReturnListOfBondEquationsDescribe() As List(Of String)
            Dim A = New List(Of String)
            Dim B = ReturnListOfBondEquations()
            For Each I In B
                A.Add(ReturnReferenceDescription(I))
            Next
            ReturnListOfBondEquationsDescribe = A
        End Function
        ''' <summary>
        ''' Returns the full citation, using vbCrLf to split long references onto several display
        ''' lines. Ids that share a source are grouped on one Case, and for some ids the result is
        ''' the same as the short label. An id not listed returns Nothing, as in
        ''' ReturnReferenceDescription.
        ''' </summary>
        Public Shared Function ReturnFullReferenceDescription(ByVal EQ As Integer) As String
            Select Case EQ
                Case SoilFrictionSPT_Parry_1977
                    ReturnFullReferenceDescription = "Parry, R.H.G. 1977. 'Estimating Bearing Capacity Of Sand from SPT Values.' Journal" & vbCrLf & "of Geotechnical Engineering Division, Vol. 103, No. GT 9, pp. 1014–1019."
                Case SoilFrictionSPT_Ftc
                    ReturnFullReferenceDescription = GREEK_PHI & " triaxial compression calibration, FHWA NHI 132031"
                Case SoilFrictionSPT_Kullhawy_Chen2007
                    ReturnFullReferenceDescription = "Kulhawy, F.H.And Chen, J.- R. (2007). 'Discussion Of 'Drilled Shaft Side Resistance in Gravelly Soils’" & vbCrLf & "by Kyle M. Rollins, Robert J. Clayton, Rodney C. Mikesell, and Bradford C. Blaise,' Journal Of " & vbCrLf & "Geotechnical And Geoenvironmental Engineering, ASCE, Vol. 133, No. 10, pp. 1325-1328."
                Case SoilFrictionSPT_Kullhawy_Mayne1990
                    ReturnFullReferenceDescription = "Kulhawy, F.H., And Mayne, P.W. (1990). 'Manual On Estimating Soil Properties For Foundation Design," & vbCrLf & "Report No.EPRI EL-6800, Electric Power Research Institute, Palo Alto, CA."
                Case SoilFrictionSPT_Peck
                    ReturnFullReferenceDescription = "Terzaghi, K.and R.B. Peck. 1967. 'Soil Mechanics in Engineering Practice'. New York" & vbCrLf & "John Wiley And Sons."
                Case SoilFrictionSPT_PILOT
                    ReturnFullReferenceDescription = GREEK_PHI & " FHWA pilot database calibrations"
                Case SoilFrictionSPT_CLAYS_Parry_1977
                    ReturnFullReferenceDescription = "Parry, R.H.G. 1977. 'Estimating Bearing Capacity Of Sand from SPT Values.' Journal" & vbCrLf & "of Geotechnical Engineering Division, Vol. 103, No. GT 9, pp. 1014–1019."
                ' The three PI bounds differ only in which curve is used, so they share one
                ' citation.
                Case SoilFrictionPI_LowerBound, SoilFrictionPI_Average, SoilFrictionPI_UpperBound
                    ReturnFullReferenceDescription = "Holtz, R., Kovacs, W. 1991. 'An introduction to geotechnical engineering'"
                Case SoilFrictionSPT_Sabatini_2002
                    ReturnFullReferenceDescription = GREEK_PHI & " Sabatini et. al, 2002, FHWA NHI-10-106"
                ' Density and the manual-based relative density both come from the same table, so
                ' one Case returns the same text for both ids.
                Case Density_ManualOfEstimatingSoilParameters_Table2_9, DR_ManualOfEstimatingSoilParameters
                    ReturnFullReferenceDescription = "Kulhawy, F.H., And Mayne, P.W. (1990). 'Manual On Estimating Soil Properties For Foundation Design," & vbCrLf & "Report No.EPRI EL-6800, Electric Power Research Institute, Palo Alto, CA., Table 2-9, pg. 1-54"
                Case Su_Simplified
                    ReturnFullReferenceDescription = "Kulhawy, F.H., And Mayne, P.W. (1990). 'Manual On Estimating Soil Properties For Foundation Design," & vbCrLf & "Report No.EPRI EL-6800, Electric Power Research Institute, Palo Alto, CA., Eq. 4-59, pg. 4-53"
                Case Su_Terzaghi_Peck_1967
                    ReturnFullReferenceDescription = "Su (ksf) = 0.13 N, Terzaghi-Peck 1967"
                ' The text spans six display lines because two separate references are joined,
                ' each broken with vbCrLf.
                Case Su_Ladd_1977_Jamiolkowski_1985
                    ReturnFullReferenceDescription = "Ladd, C. C., Foote, R., Ishihara, K., Schlosser, F., and Poulos, H. G., 'Stress-Deformation and Strength" & vbCrLf &
                                                    "Characteristics', Proceedings, 9th International Conference on Soil Mechanics and Foundation Engineering, " & vbCrLf &
                                                    "Vol. 2, Tokyo, 1977, pp. 421-494" & vbCrLf &
                                                    "Jamiolkowski, M., Ladd, C. C., Germaine, J. T., Lancellotta, R., 'New Developments in Field and Laboratory" & vbCrLf &
                                                    "Testing of Soils', Proceedings of the 11th International Conference on Soil Mechanics and Foundation" & vbCrLf &
                                                    "Engineering, San Francisco, 12-16 Aug. 1985"
                Case Su_Koutsoftas_Ladd_1985
                    ReturnFullReferenceDescription = "Koutsoftas, D.C., and Ladd, C.C. (1985). 'Design strengths for an offshore clay.' J. Geotech. Eng.," & vbCrLf &
                                                    "111(3), 337-355"
                Case E_DeepEX_Standard_Approach
                    ReturnFullReferenceDescription = "E With standard DeepEX recommendations based On soil type."
                Case E_Randolph_1981
                    ReturnFullReferenceDescription = "E Randolph, 1981 (Bowles Foundation Manual 1991)"
                Case E_Dappolonia_1970
                    ReturnFullReferenceDescription = "E (MPa) = 18 + 0.75 N, Sands, D'Appolonia, 1970 (Bowles Foundation Manual 1991)"
                Case E_BowlesSandAndGravel1_1981
                    ReturnFullReferenceDescription = "E (MPa) = 1.2 (N + 6), Sand & Gravel, Bowles, 1981, Foundation Manual"
                Case E_BowlesSandAndGravel2_1981
                    ReturnFullReferenceDescription = "E (MPa) = 0.6 (N + 6) for N<15, else 0.6 (N + 6) + 2, Sand & Gravel, Bowles, 1981, Foundation Manual"
                Case E_BowlesSiltySand_1981
                    ReturnFullReferenceDescription = "E (MPa) = 0.3 (N + 6), Silt, Silty Sand, Bowles, 1981, Foundation Manual"
                Case E_AASHTO_LRFD8th
                    ReturnFullReferenceDescription = "E (ksi), AASHTO LRFD 'Bridge Design Manual', 8th Edition, from 0.056 to 0.167 N1(60), Table C10.4.6.3.-1"
                Case e50_Clays_Reese
                    ReturnFullReferenceDescription = GREEK_Epsilon & "50 FHWA/TX-79/38+244-1, Table 4.1"
                Case kReese_Sands
                    ReturnFullReferenceDescription = "Reese, L.C., W.R. Coz & F.D. Koop 1974. 'Field testing and analysis of laterally loaded piles in sand.'" & vbCrLf &
                                                    "Proceedings of the VI Annual Offshore Technology Conference, Houston, Texas, 2 (OTC 2080): 473-485"
                Case kReese_Sands_DR
                    ReturnFullReferenceDescription = "k vs DR, 50 FHWA/TX-79/38+244-1, Figure 5.3"
                Case DR_DeepEX
                    ReturnFullReferenceDescription = "DR, Bowles, Manual of Estimating Soil Parameters, DeepEX approach"
                Case OCR_FHWA_GEC10_LRFD
                    ReturnFullReferenceDescription = "OCR, FHWA GEC 010. 2010, 'Drilled Shafts: Construction Procedures and LRFD Design Methods, Eq. 13-11, 13-12"
                ' The bond citations name the specific equation or curve set, while the short
                ' labels give only source and anchor type.
                Case BOND_FHWA_2003_GRAVITY_ANCHORS
                    ReturnFullReferenceDescription = "Federal Highway Administration, FHWA GEC7-2003, FHWA0-IF-03-017, 2003, Eq. 3-4"
                Case BOND_BUSTAMANTE_GRAVITY_ANCHORS
                    ReturnFullReferenceDescription = "T.A. 95 recommendations, 1993, 'Tirants d'ancrage', Recommandations cocernant la conception, le calcul," & vbCrLf &
                                                    "l'execution et le controle, Bustamante curves"
                Case BOND_BUSTAMANTE_PRESSURE_GROUTED
                    ReturnFullReferenceDescription = "T.A. 95 recommendations, 1993, 'Tirants d'ancrage', Recommandations cocernant la conception, le calcul," & vbCrLf &
                                                    "l'execution et le controle, Bustamante curves"
                Case BOND_XP_94_240_GRAVITY_ANCHORS
                    ReturnFullReferenceDescription = "Normalisation Francaise, XP P 94-240, 1998"
                Case BOND_XP_94_240_PRESSURE_ANCHORS
                    ReturnFullReferenceDescription = "Normalisation Francaise, XP P 94-240, 1998"
                Case BOND_France62_GRAVITY_ANCHORS
                    ReturnFullReferenceDescription = "Fascicule No 62 - Titre V, No-93-3 T.O., 1993, 'Regles Techniques de conception et de calcul des fondations" & vbCrLf &
                                                    "des ouvrages de genie civil.'"
                Case BOND_France62_PRESSURE_ANCHORS
                    ReturnFullReferenceDescription = "Fascicule No 62 - Titre V, No-93-3 T.O., 1993, 'Regles Techniques de conception et de calcul des fondations" & vbCrLf &
                                                    "des ouvrages de genie civil.'93"
            End Select
        End Function
        ''' <summary>
        ''' Checks the disk on every call with no caching, so the result can change if files are
        ''' added or removed while the program runs. EQ is passed ByRef but is not changed here or
        ''' in GetRelativeImgFileName.
        ''' </summary>
        Public Shared Function ImgFileExists(ByRef EQ As Integer) As Boolean
            Dim A = GetRelativeImgFileName(EQ)
            ImgFileExists = My.Computer.FileSystem.FileExists(ImgDirectory & A)
        End Function
        ''' <summary>
        ''' Prefixes six zeros and keeps the last six characters. For example, EQ 3 gives "0000003",
        ''' then "000003", then "000003.jpg"; EQ 4001 gives "0000004001", then "004001.jpg". An id
        ''' with more than six digits keeps only its last six, so 1234567 becomes "234567.jpg".
        ''' </summary>
        Public Shared Function GetRelativeImgFileName(ByRef EQ As Integer) As String
            Dim A = "000000" & EQ
            GetRelativeImgFileName = A.Substring(A.Length - 6, 6) & ".jpg"
        End Function
        ''' <summary>
        ''' Joins ImgDirectory and the padded name, so id 2000 gives "TXTdata\Equations\002000.jpg".
        ''' It does not check that the file exists; call ImgFileExists for that.
        ''' </summary>
        Public Shared Function GetImgFileName(ByRef EQ As Integer) As String
            Dim A = GetRelativeImgFileName(EQ)
            A = ImgDirectory & A
            GetImgFileName = A
        End Function
        ''' <summary>
        ''' Returns fixed header text for the equation image section; it does not depend on any id.
        ''' </summary>
        Public Shared Function ReturnRefernceFullImageDescription() As String
            ReturnRefernceFullImageDescription = "This section presents detailed equation format and tables for each method used " & vbCrLf &
                                                "in the current statistical soil property evaluation."
        End Function
        ''' <summary>
        ''' Returns a new list of test type codes on every call, always with at least one entry.
        ''' Worked cases: 501 gives [ATTERBERG]; 1002 gives [OCR]; 1003 gives [ATTERBERG, OCR];
        ''' 4001, 3000 or an unknown id such as 0 gives [SPT].
        ''' </summary>
        Public Shared Function EquationUsesTestType(ByRef EQ As Integer) As List(Of Integer)
            EquationUsesTestType = New List(Of Integer)
            ' The lower limit is the first PI id and the upper limit is the literal 999, so the
            ' band ends just below the Su ids at 1000. Both comparisons are evaluated because And
            ' does not short-circuit, which is harmless for plain comparisons.
            If CBool(EQ >= SoilFrictionPI_LowerBound And EQ <= 999) Then
                EquationUsesTestType.Add(TEST_TYPE_ATTERBERG)
            Else
                Select Case EQ
                    Case Su_Ladd_1977_Jamiolkowski_1985
                        EquationUsesTestType.Add(TEST_TYPE_OCR)
                        ' Leaving here returns the list as built so far and skips the SPT default
                        ' below.
                        Exit Function
                    Case Su_Koutsoftas_Ladd_1985
                        EquationUsesTestType.Add(TEST_TYPE_ATTERBERG)
                        EquationUsesTestType.Add(TEST_TYPE_OCR)
                        Exit Function
                End Select
                ' The count is zero only when neither named Case matched, because both of those
                ' exit early; so every other id outside the 500 to 999 band, known or not, is
                ' reported as SPT-based.
                If EquationUsesTestType.Count = 0 Then
                    EquationUsesTestType.Add(TEST_TYPE_SPT)
                End If
            End If
        End Function
    End Class
End Module
