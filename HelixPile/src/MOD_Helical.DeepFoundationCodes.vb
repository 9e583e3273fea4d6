' Converts between integer codes and their text forms for deep foundation records: construction
' methods, pile geometry, foundation types, displacement locations and drive sequences. Most
' categories come as a trio of functions: one maps an integer to a short code, one maps it to a
' description, and one parses a short code back to the integer. The parsers trim and upper-case
' their input before matching. They return -1 for text they do not recognise, while the
' integer-to-text functions fall back to "Unknown" or "Not Defined". Construction methods use two
' separate numberings: a long table parsed by GetConstructionMethodConstant and a short 0–6 scheme
' shared by the ConstructionMethodShort functions.
#Region "Imports"



#End Region

Partial Module MOD_Helical

    Partial Public Class Helical_Pile

        ''' <summary>
        ''' Parses the long construction method table. Nothing, blank and "UNK" all give 0, and
        ''' unrecognised text gives -1. These numbers are not the short 0–6 scheme: "DS" gives 2
        ''' here but 3 from GetConstructionMethodShortConstant, so results from the two parsers must
        ''' not be mixed.
        ''' </summary>
        Public Shared Function GetConstructionMethodConstant(ByVal methodCode As String) As Integer
            'Primary method for reading a string to determine a construction method code
            If methodCode Is Nothing Then Return 0
            ' Matching ignores case and surrounding spaces, so " dswb" becomes "DSWB" and returns
            ' 7.
            Select Case methodCode.Trim().ToUpper()


                Case "", "UNK" : Return 0
                Case "ACNP" : Return 1
                Case "DS" : Return 2
                Case "DSD" : Return 3
                Case "DSOSC" : Return 4
                Case "DSRC" : Return 5
                Case "DSRO" : Return 6
                Case "DSWB" : Return 7
                Case "DSWBC" : Return 8
                Case "DSWP" : Return 9
                Case "DSWPC" : Return 10
                Case "DSWW" : Return 11
                Case "DSWWC" : Return 12
                Case "FCC" : Return 13
                Case "ID" : Return 14
                Case "JACK" : Return 15
                Case "JET" : Return 16
                Case "JETID" : Return 17
                Case "MDC" : Return 18
                Case "MIP" : Return 19
                Case "SP" : Return 20
                Case "VD" : Return 21
                Case "VDID" : Return 22
                ' "HEL" returns the shared ConstructionMethodCOde_HEL constant rather than a
                ' literal. Its value must stay distinct from 0–22 for callers to tell it apart.
                Case "HEL" : Return ConstructionMethodCOde_HEL
                ' -1 marks unrecognised text, which keeps it separate from the 0 returned for
                ' blank or "UNK".
                Case Else : Return -1
            End Select
        End Function
        ''' <summary>
        ''' Derives a short-scheme construction method from a general foundation type and a subtype.
        ''' Both parameters are ByRef but only read. Example: general type 0 with subtype 3 gives 3,
        ''' and general type 0 with subtype 4 gives 2.
        ''' </summary>
        Public Shared Function GetFHWAconstructionMethodCodeFromGeneralTYpe(ByRef MyGeneralType As Integer, ByRef MyType As Integer) As Integer

            ' No explicit initial value, so any combination not matched below returns Integer's
            ' default of 0. Examples are general type 0 with subtype 6, or any general type other
            ' than 0 or 1.
            Dim ConstructionMethod As Integer

            Select Case MyGeneralType
                Case 0 ' deep foundation pile
                    Select Case MyType
                        Case 1, 3
                            ConstructionMethod = 3
                        Case 4
                            ConstructionMethod = 2
                        Case 5
                            ConstructionMethod = 1
                        Case 2
                            ConstructionMethod = 4
                    End Select

                Case 1 ' drilled shaft foundation
                    Select Case MyType
                        ' Case Else means every subtype of general type 1, including 0 or negative
                        ' values, maps to 5.
                        Case Else
                            ConstructionMethod = 5
                    End Select

            End Select

            ' Assigning to the function name sets the return value that is used when the function
            ' exits.
            GetFHWAconstructionMethodCodeFromGeneralTYpe = ConstructionMethod

        End Function
        ''' <summary>
        ''' Short-scheme construction method code for display. Codes 1–6 round-trip through
        ''' GetConstructionMethodShortConstant. Code 0 yields "Not Defined", which that parser reads
        ''' as -1 rather than 0.
        ''' </summary>
        Public Shared Function ConstructionMethodShortCode(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "Not Defined"
                Case 1 : Return "ACNP" ' ACNP
                Case 2 : Return "CIP" ' FHWA doesn't delineate short code
                Case 3 : Return "DS" ' DS
                Case 4 : Return "ID" ' ID
                Case 5 : Return "SP" ' SP
                Case 6 : Return "HEL" ' HEL
                Case Else : Return "Unknown"
            End Select
        End Function
        ''' <summary>
        ''' Uses the same 0–6 indices as ConstructionMethodShortCode, so both tables must be changed
        ''' together to stay paired.
        ''' </summary>
        Public Shared Function ConstructionMethodShortDescription(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "Not Defined"
                Case 1 : Return "Auger Cast"
                Case 2 : Return "Cast-In-Place"
                Case 3 : Return "Drilled Shaft"
                Case 4 : Return "Impact Driven"
                Case 5 : Return "Screw Pile"
                Case 6 : Return "Helical Pile"
                Case Else : Return "Unknown"
            End Select
        End Function
        ''' <summary>
        ''' Inverse of ConstructionMethodShortCode for 1–6, with a blank string giving 0. Trim is
        ''' called on methodCode directly, so the argument must not be Nothing.
        ''' </summary>
        Public Shared Function GetConstructionMethodShortConstant(ByVal methodCode As String) As Integer
            Select Case methodCode.Trim().ToUpper()
                Case "" : Return 0 '                          NotDefined     
                Case "ACNP" : Return 1 '                     AugerCast
                Case "CIP" : Return 2 '                     CastInPlace
                Case "DS" : Return 3 '                     DrivenShaft
                Case "ID" : Return 4 '                     ImpactDriven
                Case "SP" : Return 5 '                     ScrewPile
                Case "HEL" : Return 6 '                     HelicalPile
                Case Else : Return -1
            End Select
        End Function
        ''' <summary>
        ''' Geometry short code: 1 is "U" and 2 is "V". Codes outside 0–2 return "Unknown".
        ''' </summary>
        Public Shared Function DeepFoundationGeometryCode(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "Not Defined"
                Case 1 : Return "U"
                Case 2 : Return "V"
                Case Else : Return "Unknown"
            End Select
        End Function
        ''' <summary>
        ''' Same indices as DeepFoundationGeometryCode, giving the full words for display.
        ''' </summary>
        Public Shared Function DeepFoundationGeometryDescription(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "Not Defined"
                Case 1 : Return "Uniform"
                Case 2 : Return "Variable"
                Case Else : Return "Unknown"
            End Select
        End Function
        ''' <summary>
        ''' Parses "U" or "V" in any case, with "" giving 0. geometryCode must not be Nothing
        ''' because Trim is called on it directly.
        ''' </summary>
        Public Shared Function GetDeepFoundationGeometryConstant(ByVal geometryCode As String) As Integer
            Select Case geometryCode.Trim().ToUpper()
                Case "" : Return 0
                Case "U" : Return 1
                Case "V" : Return 2
                Case Else : Return -1
            End Select
        End Function
        ''' <summary>
        ''' Foundation type short code for indices 0–17. These indices match
        ''' DeepFoundationTypeDescription and GetDeepFoundationTypeConstant entry for entry.
        ''' </summary>
        Public Shared Function DeepFoundationTypeCodeShort(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "Not Defined"
                Case 1 : Return "AC" ' AC"
                Case 2 : Return "BC" ' BC"
                Case 3 : Return "CC"  '"CC"
                Case 4 : Return "CMP"  '"CMP"
                Case 5 : Return "FC"    '"FC"
                Case 6 : Return "HEL"    '"HEL"
                Case 7 : Return "M"     '"M"
                Case 8 : Return "MI"    '"MI"
                Case 9 : Return "OC"    '"OC"
                Case 10 : Return "RC"    '"RC"
                Case 11 : Return "SC"    '"SC"
                Case 12 : Return "SH"    '"SH"
                Case 13 : Return "SP"    '"SP"
                Case 14 : Return "SPC"   '"SPC"
                Case 15 : Return "SPO"   '"SPO"
                Case 16 : Return "ST"    '"ST"
                Case 17 : Return "T"     '"T"
                Case Else : Return "Unknown"
            End Select
        End Function
        ''' <summary>
        ''' Example: 15 gives "Steel Pipe Open", the same index that "SPO" parses to.
        ''' </summary>
        Public Shared Function DeepFoundationTypeDescription(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "Not Defined"
                Case 1 : Return "Auger Cast"
                Case 2 : Return "Drilled Shaft, Caisson, or Pier"
                Case 3 : Return "Concrete Cylinder (hollow)"
                Case 4 : Return "Composite"
                Case 5 : Return "Franki"
                Case 6 : Return "Helical Pile"
                Case 7 : Return "Monotube"
                Case 8 : Return "Micropile"
                Case 9 : Return "Octogonal Concrete"
                Case 10 : Return "Round Concrete (solid)"
                Case 11 : Return "Square Concrete"
                Case 12 : Return "Steel H-Pile"
                Case 13 : Return "Screw"
                Case 14 : Return "Steel Pipe Closed"
                Case 15 : Return "Steel Pipe Open"
                Case 16 : Return "Step Tapered"
                Case 17 : Return "Timber"
                Case Else : Return "Unknown"
            End Select
        End Function
        ''' <summary>
        ''' Nothing is treated as blank and returns 0 instead of failing on Trim. Example: " spo "
        ''' becomes "SPO" and returns 15, which DeepFoundationTypeCodeShort turns back into "SPO".
        ''' </summary>
        Public Shared Function GetDeepFoundationTypeConstant(ByVal foundationTypeCode As String) As Integer
            Select Case If(foundationTypeCode Is Nothing, "", foundationTypeCode.Trim().ToUpper())
                Case "" : Return 0 ' Notdefined     
                Case "AC" : Return 1 ' AugerCastPile
                Case "BC" : Return 2 ' DrilledShaftPile
                Case "CC" : Return 3 ' CFATPile
                Case "CMP" : Return 4 ' Composite
                Case "FC" : Return 5 ' FrankiPile
                Case "HEL" : Return 6 ' HelicalPile
                Case "M" : Return 7 ' MonotubePile
                Case "MI" : Return 8 ' MicroPile
                Case "OC" : Return 9 ' ConcretePileOctagonal
                Case "RC" : Return 10 ' ConcretePileRound
                Case "SC" : Return 11 ' ConcretePileSquare
                Case "SH" : Return 12 ' SteelPilePointsUp
                Case "SP" : Return 13 ' ScrewPile
                Case "SPC" : Return 14 ' SteelPipePileClosed
                Case "SPO" : Return 15 ' SteelPipePileOpen
                Case "ST" : Return 16 ' SteppedTapered
                Case "T" : Return 17 ' TimberPile
                Case Else : Return -1
            End Select
        End Function

        ' for displacement tables:
        Public Shared Function DisplacementLocationCode(ByVal codeValue As Integer) As String
            ' Unlike the other tables, 0 is a real location here ("T", top of pile). Only values
            ' outside 0–2 give "Not Defined".
            Select Case codeValue
                Case 0 : Return "T"
                Case 1 : Return "B"
                Case 2 : Return "S"
                Case Else : Return "Not Defined"
            End Select
        End Function
        ''' <summary>
        ''' Same 0–2 indices as DisplacementLocationCode.
        ''' </summary>
        Public Shared Function DisplacementLocationDescription(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "Top of Pile"
                Case 1 : Return "Bottom of Pile"
                Case 2 : Return "Load Transfer Segment"
                Case Else : Return "Not Defined"
            End Select
        End Function
        ''' <summary>
        ''' There is no blank case, so "" returns -1 rather than 0. locationCode must not be Nothing
        ''' because Trim is called on it directly.
        ''' </summary>
        Public Shared Function GetDisplacementLocationConstant(ByVal locationCode As String) As Integer
            Select Case locationCode.Trim().ToUpper()
                Case "T" : Return 0
                Case "B" : Return 1
                Case "S" : Return 2
                Case Else : Return -1
            End Select
        End Function

        ' For drive data
        Public Shared Function DriveSequenceCodeShortDescription(ByVal codeValue As Integer) As String
            ' Codes 0 and anything outside 1–8 both give "UNK". Example: 9 becomes "UNK", which
            ' GetDriveSequenceConstant parses back as 0.
            Select Case codeValue
                Case 0 : Return "UNK"
                Case 1 : Return "INIT"
                Case 2 : Return "RD1"
                Case 3 : Return "RD2"
                Case 4 : Return "RD3"
                Case 5 : Return "RD4"
                Case 6 : Return "RD5"
                Case 7 : Return "RD6"
                Case 8 : Return "RD7"
                Case Else : Return "UNK"
            End Select
        End Function
        ''' <summary>
        ''' Same indices as DriveSequenceCodeShortDescription. Code 2 onward counts restrikes from
        ''' 1, so code n is restrike n-1 for n from 2 to 8.
        ''' </summary>
        Public Shared Function DriveSequenceDescription(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "Sequence Unknown"
                Case 1 : Return "Initial Drive"
                Case 2 : Return "Restrike 1"
                Case 3 : Return "Restrike 2"
                Case 4 : Return "Restrike 3"
                Case 5 : Return "Restrike 4"
                Case 6 : Return "Restrike 5"
                Case 7 : Return "Restrike 6"
                Case 8 : Return "Restrike 7"
                Case Else : Return "Sequence Unknown"
            End Select
        End Function
        ''' <summary>
        ''' Both "" and "UNK" map to 0, so any out-of-range code written out as "UNK" reads back as
        ''' 0. sequenceCode must not be Nothing because Trim is called on it directly.
        ''' </summary>
        Public Shared Function GetDriveSequenceConstant(ByVal sequenceCode As String) As Integer
            Select Case sequenceCode.Trim().ToUpper()
                Case "", "UNK" : Return 0     '    Unknown
                Case "INIT" : Return 1       '    Initial drive
                Case "RD1" : Return 2        '    Restrike 1
                Case "RD2" : Return 3        '    Restrike 2
                Case "RD3" : Return 4        '    Restrike 3
                Case "RD4" : Return 5        '    Restrike 4
                Case "RD5" : Return 6        '    Restrike 5
                Case "RD6" : Return 7        '    Restrike 6
                Case "RD7" : Return 8        '    Restrike 7
                Case Else : Return -1
            End Select
        End Function
        ''' <summary>
        ''' Separate drive sequence scheme with indices 0–13: 1–2 are initial drives, 3–8 are
        ''' beginnings of restrikes 1–6, and 9–13 are ends of the initial drive and restrikes 1–4.
        ''' Example: 10 gives "EOR1".
        ''' </summary>
        Public Shared Function DriveSequence2CodeShortDescription(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "UNK"
                Case 1 : Return "BOD"
                Case 2 : Return "BOD2"
                Case 3 : Return "BOR1"
                Case 4 : Return "BOR2"
                Case 5 : Return "BOR3"
                Case 6 : Return "BOR4"
                Case 7 : Return "BOR5"
                Case 8 : Return "BOR6"
                Case 9 : Return "EOD"
                Case 10 : Return "EOR1"
                Case 11 : Return "EOR2"
                Case 12 : Return "EOR3"
                Case 13 : Return "EOR4"
                Case Else : Return "UNK"
            End Select
        End Function
        ''' <summary>
        ''' Matches DriveSequence2CodeShortDescription index for index. For example, 10 gives "End
        ''' of Restrike 1", and values outside 1–13 give "Unknown".
        ''' </summary>
        Public Shared Function DriveSequence2Description(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0 : Return "Unknown"
                Case 1 : Return "Initial Drive"
                Case 2 : Return "Initial Drive 2"
                Case 3 : Return "Beginning of Restrike 1"
                Case 4 : Return "Beginning of Restrike 2"
                Case 5 : Return "Beginning of Restrike 3"
                Case 6 : Return "Beginning of Restrike 4"
                Case 7 : Return "Beginning of Restrike 5"
                Case 8 : Return "Beginning of Restrike 6"
                Case 9 : Return "End of Initial Drive"
                Case 10 : Return "End of Restrike 1"
                Case 11 : Return "End of Restrike 2"
                Case 12 : Return "End of Restrike 3"
                Case 13 : Return "End of Restrike 4"
                Case Else : Return "Unknown"
            End Select
        End Function

    End Class


End Module
