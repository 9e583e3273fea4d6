Module MOD_NumberRecognizer
    ''' <summary>
    ''' Άμεσος αναγνωριστήτας αριθμών με βάση τους τυπικούς αριθμούς και παραλλαγές
    ''' </summary>
    Public MyNumberRecognizer As New NumberRecognizer

#Region "NumberRecognizerClass"
    ''' <summary>
    ''' ΚΛΑΣΗ ΑΝΑΓΝΩΡΙΣΤΗΣ ΚΟΙΝΩΝ ΑΡΙΘΜΗΤΙΚΩΝ ΠΑΡΑΣΤΑΣΕΩΝ
    ''' </summary>
    Public Class NumberRecognizer
        ''' <summary>
        ''' Each item's position in this list is the index that ReturnMatchingIndex returns and
        ''' SynthesizeNumberFromItemList reads back. Items are only ever appended, so existing
        ''' indices never shift.
        ''' </summary>
        Public BasicItems As New List(Of NumberRecognitionItem) 'Λίστα με την κατάταξη των ποσοτικών αριθμητικων παραστάσεων
        ''' <summary>
        ''' The same four codes are declared again in NumberRecognitionItem. Keep both sets equal.
        ''' </summary>
        Public Const Type_Number = 0
        Public Const Type_Order = 1
        Public Const Type_Sign = 2
        Public Const Type_Decimal = 3
        Public Sub New()
            SetDefaultNumbers()
        End Sub
        ''' <summary>
        '''  ΚΑΘΟΡΙΣΜΟΣ ΒΑΣΙΚΩΝ ΑΡΙΘΜΩΝ
        ''' </summary>
        Sub SetDefaultNumbers()
            Dim NR As NumberRecognitionItem
            ' Values are whole numbers. The Double literals passed here are converted to the
            ' Integer parameter of the constructor.
            NR = New NumberRecognitionItem("one", Type_Number, 1.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("two", Type_Number, 2.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("three", Type_Number, 3.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("four", Type_Number, 4.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("five", Type_Number, 5.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("six", Type_Number, 6.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("six", Type_Number, 7.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("seven", Type_Number, 7.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("eight", Type_Number, 8.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("nine", Type_Number, 9.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("ten", Type_Number, 10.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("eleven", Type_Number, 11.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("twelve", Type_Number, 12.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("thirteen", Type_Number, 13.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("fourteen", Type_Number, 14.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("fifteen", Type_Number, 15.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("sixteen", Type_Number, 16.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("seventeen", Type_Number, 17.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("eighteen", Type_Number, 18.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("nineteen", Type_Number, 19.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("twenty", Type_Number, 20.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("thirty", Type_Number, 30.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("fourty", Type_Number, 40.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("fifty", Type_Number, 50.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("sixty", Type_Number, 60.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("seventy", Type_Number, 70.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("eighty", Type_Number, 80.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("ninety", Type_Number, 90.0, 1)
            AddToItems(NR)
            NR = New NumberRecognitionItem("hundred", Type_Order, 100.0, 100)
            AddToItems(NR)
            NR = New NumberRecognitionItem("thousand", Type_Order, 1000.0, 1000)
            AddToItems(NR)
            NR = New NumberRecognitionItem("million", Type_Order, 1000000.0, 1000000)
            AddToItems(NR)
            ' Both the singular and plural forms scale by a million.
            NR = New NumberRecognitionItem("millions", Type_Order, 1000000.0, 1000000)
            AddToItems(NR)
            NR = New NumberRecognitionItem("point", Type_Decimal, 0.0, 0)
            AddToItems(NR)
            ' A sign item carries -1 as its value, and that value is used directly as the
            ' multiplier.
            NR = New NumberRecognitionItem("minus", Type_Sign, -1.0, 0)
            AddToItems(NR)
            NR = New NumberRecognitionItem("negative", Type_Sign, -1.0, 0)
            AddToItems(NR)
            NR = New NumberRecognitionItem("forty", Type_Number, 40.0, 1)
            AddToItems(NR)
        End Sub
        ''' <summary>
        ''' Προσθήκη νέου αριθμού στα βασικά
        ''' </summary>
        Sub AddToItems(ByRef NR As NumberRecognitionItem)
            ' Duplicate names are not rejected here.
            BasicItems.Add(NR)
        End Sub

        ''' <summary>
        ''' Συνθέτει τον δεδομένο αριθμό από λουτρό ομιλίας
        ''' </summary>
        ''' <returns>Το αριθμητικό αποτέλεσμα εφόσον υπάρχει</returns>
        ''' <remarks>Χωρίς να είναι αναγκαία η λίστα να ξεκινά με μοναδιαίο αποτέλεσμα
        ''' Η παρατιθέμενη λίστα λέξεων μπορεί να διαδραματίζει ρόλο υποσυνόλου της μεγαλύτερης</remarks>
        Public Function SynthesizeNumber(ByRef MyWords As List(Of String), Optional ByRef iStart As Integer = -1) As Double

            Dim myNumber As Double = Double.NaN
            Dim i0 As Integer
            ' A negative iStart means search from the first word. Otherwise searching starts at
            ' iStart, and words before it are never looked at.
            If iStart < 0 Then i0 = Find1stValidIndx(MyWords) Else i0 = Find1stValidIndx(MyWords, iStart)
            Dim i1 As Integer

            If i0 >= 0 Then
                ' A token that already reads as a number stands alone and is parsed with the
                ' current culture. Number words after it start the next number, not this one.
                If IsNumeric(MyWords(i0)) Then
                    myNumber = CDbl(MyWords(i0))
                    ' iStart is ByRef, so the caller learns where the next number may begin.
                    iStart = i0 + 1
                Else
                    i1 = FindLastNextValidIndx(MyWords, i0)
                    ' A single recognised word with no recognised word after it forms a run of
                    ' one.
                    If i1 < 0 Then i1 = i0
                    'Ως εδώ είναι σιγουρα υπολείμματα αριθμού
                    'Δημιουργούμε αρχικά μια λίστα των indexes που συνθέτουν τον αριθμό
                    Dim myel As New List(Of Integer)
                    For i = i0 To i1
                        ' Every word in the run passed IsContained, so no index stored here is -1.
                        myel.Add(ReturnMatchingIndex(MyWords(i)))
                    Next
                    iStart = i1 + 1
                    ' Returns NaN when nothing recognisable is found from the start position.
                    myNumber = SynthesizeNumberFromItemList(myel)
                End If
            End If

            Return myNumber

        End Function
        ''' <summary>
        ''' Συνθέτει διαδοχικά όσους αριθμούς υπάρχουν σε μία ομιλία
        ''' </summary>
        ''' <remarks>Η δήλωση SynthesizeNumberList ερμηνεύεται ως εξής 
        ''' Στη λίστα λέξεων που έχω είμαι σίγουρος ότι δεν υπάρχουν άλλες λέξεις 
        ''' παρά μόνο εκείνες που επηρεάζουν τον αριθμό
        ''' Μια Κλάση διασφαλίζει ότι επί της ουσίας αν αποκλείσουμε όσα δεν είναι αναγνωρίσιμα 
        ''' την αφήνουμε στο ανώτταο πεδίο διαχείρισης.Αυτό είναι κεντρική ιδέα.
        ''' </remarks>
        Public Function SynthesizeNumberList(ByRef MyWords As List(Of String)) As List(Of Double)

            Dim myLst As New List(Of Double)
            Dim imax As Integer = MyWords.Count - 1
            Dim iStart As Integer = -1
            ' The first call passes -1 to search from the beginning. Each call moves iStart past
            ' the words it consumed.
            Dim a As Double = SynthesizeNumber(MyWords, iStart)

            If Not Double.IsNaN(a) Then
                myLst.Add(a)
                ' iStart equal to the word count means every word has been consumed.
                Do Until iStart > imax
                    a = SynthesizeNumber(MyWords, iStart)
                    ' A run that yields no value, such as one starting with "hundred", ends the
                    ' whole list, even if later words would form numbers.
                    If Double.IsNaN(a) Then Exit Do
                    myLst.Add(a)
                    If iStart > imax Then Exit Do
                Loop
            End If
            Return myLst
        End Function
        ''' <summary>
        ''' Βρίσκει το πρώτο διαθέσιμο και έγκυρο indx στη λίστα
        ''' </summary>
        Private Function Find1stValidIndx(ByRef MyWords As List(Of String),
                                          Optional iStart As Integer = -1) As Integer
            Dim myIndx As Integer = -1
            If iStart < 0 Then
                ' Numeric tokens are tested before the word list, so a digit string is accepted
                ' even though it is not a listed word.
                For i = 0 To MyWords.Count - 1
                    If IsNumeric(MyWords(i)) Then
                        myIndx = i : Exit For
                    Else
                        If IsContained(MyWords(i).ToLower) Then myIndx = i : Exit For
                    End If
                Next
            Else
                ' If iStart is at or past the word count, the loop does not run and -1 is
                ' returned.
                For i = iStart To MyWords.Count - 1
                    If IsNumeric(MyWords(i)) Then
                        myIndx = i : Exit For
                    Else
                        If IsContained(MyWords(i).ToLower) Then myIndx = i : Exit For
                    End If
                Next
            End If
            Return myIndx
        End Function
        ''' <summary>
        ''' Βρίσκει το επόμενο μέγιστο έγκυρο index στη λίστα
        ''' </summary>
        Private Function FindLastNextValidIndx(ByRef MyWords As List(Of String), ByRef i1 As Integer) As Integer

            Dim myIndx As Integer = -1
            ' The run stops at the first word not in the list. A digit string also ends it, so
            ' "twenty 5" gives two separate numbers.
            For i = i1 + 1 To MyWords.Count - 1
                If IsContained(MyWords(i).ToLower) Then
                    myIndx = i
                Else
                    Exit For
                End If
            Next
            ' Returns -1 when the word right after i1 is not recognised. The caller then treats i1
            ' alone as the run.
            Return myIndx

        End Function
        ''' <summary>
        ''' Επιστρέφει την ύπαρξη ή όχι μιας λέξης στο λουτρό των βασικών αριθμών
        ''' </summary>
        Public Function IsContained(ByRef myword As String) As Boolean

            Dim myval As Boolean

            For i = 0 To BasicItems.Count - 1
                ' The input is lower-cased, so names in BasicItems must be stored in lower case to
                ' match.
                If BasicItems(i).Name = myword.ToLower Then
                    myval = True
                    Exit For
                End If
            Next
            Return myval


        End Function
        ''' <summary>
        ''' Επιστρέφει το index της λέξης που ταυτίζονται μέσα στο λουτρό των αναγνωρίσιμων λέξεων
        ''' </summary>
        ''' <returns>Αν δεν υπάρχει ενημερώνει -1</returns>
        Public Function ReturnMatchingIndex(ByRef myword As String) As Integer

            Dim myval As Integer = -1

            ' The first match wins, so if a name appears twice, only its earlier entry is ever
            ' used.
            For i = 0 To BasicItems.Count - 1
                If BasicItems(i).Name = myword.ToLower Then
                    myval = i
                    Exit For
                End If
            Next
            Return myval

        End Function
        ''' <summary>
        ''' Αυτή η ρουτίνα συνθέτει τον αριθμό από τη λίστα των αριθμών
        ''' Γενικά είναι αποτέλεσμα πολλαπλασιασμών
        ''' Στο υπολόγισμό της είναι εκείνη που  επιβεβαιώνει ότι κάθε αριθμός ξεκινά από
        ''' ένα σύνολο λέξεων που αντιστοιχούν σε αριθμούς και τελειώνουν είτε με την λέξη point
        ''' είτε με την λέξη τελειώματος άλλου αριθμού.
        ''' </summary>
        Private Function SynthesizeNumberFromItemList(ByRef MyL As List(Of Integer)) As Double

            ' Stays NaN when the run, after an optional sign, does not begin with a number word,
            ' e.g. "hundred" alone or "minus" alone.
            Dim myNumber As Double = Double.NaN

            Dim MyNumberList As New List(Of Double) 'Βασική λίστα που κρατάει αυτοτελείς αριθμούς αλλά και ψηφία
            ' Digits after "point" are appended to this string and parsed once at the end. With no
            ' point read it stays "0.", and the integer part is left unchanged.
            Dim ic As String = "0."
            Dim Sign As Double = 1.0
            Dim iend As Integer = MyL.Count - 1
            'ΑΝΑΛΥΣΗ ΛΙΣΤΑΣ----------------------------------------------------------------
            Dim iStart As Integer = 0
            ' Only a sign in first position is honoured. A sign word later in the run matches no
            ' Case below and is skipped.
            If BasicItems(MyL(0)).ItemType = Type_Sign Then
                Sign = BasicItems(MyL(0)).Value
                iStart = 1
                If iend = 0 Then Return myNumber
            End If
            'Ο Αριθμός ξεκινάει από μονοψήφιο
            If BasicItems(MyL(iStart)).ItemType = Type_Number Then
                MyNumberList.Add(BasicItems(MyL(iStart)).Value)
                If iStart <> iend Then
                    '(1)Στην ανάγνωση της λίστας μπορούν να συμβούν 3 τύποι αναγνώρισης που
                    'καθορίζουν και το περιεχόμενό τους :αριθμός/στόιχείο αριθμού/τάξη αριθμού
                    For i = iStart + 1 To iend
                        Select Case BasicItems(MyL(i)).ItemType
                            Case Type_Number
                                MyNumberList.Add(BasicItems(MyL(i)).Value)
                            Case Type_Decimal
                                ' A trailing "point" adds no decimals.
                                If i = iend Then Exit For
                                ' Each number word after the point contributes its value's digits
                                ' in order: "point two five" gives "0.25". Order words here are
                                ' ignored.
                                For j = i + 1 To iend
                                    If BasicItems(MyL(j)).ItemType = Type_Number Then
                                        ic = ic & BasicItems(MyL(j)).Value
                                    End If
                                Next
                                ' Nothing after the decimal part is read, so the point always ends
                                ' the number.
                                Exit For
                            ' An order word multiplies every term smaller than itself: "two thousand
                            ' three hundred" gives [2000, 300].
                            Case Type_Order
                                '(1)Το μόνο πρόβλημα είναι ότι κάθε νέα τάξη
                                'ενεργοποιεί αυτόματα διεργασία πολλαπλασιασμού
                                For k = 0 To MyNumberList.Count - 1
                                    If MyNumberList(k) < BasicItems(MyL(i)).Order Then MyNumberList(k) *= BasicItems(MyL(i)).Order
                                Next
                        End Select
                    Next
                End If
            End If
            ' ΓΙΝΟΜΕΝΟ

            If MyNumberList.Count > 0 Then
                ' Terms are summed. "two hundred thirty four" builds [200, 30, 4] and gives 234.
                myNumber = 0.0
                Dim lmax As Integer = MyNumberList.Count - 1
                For i = 0 To lmax
                    myNumber += MyNumberList(i)
                Next
                myNumber = myNumber * Sign
                'Προστέθηκε κλάδος με υποστήριξη της -κόμμας- / Απρόσμενο αποτέλεσμα
                Dim tmpNumber As Double
                ' Invariant culture is used so "." is always the separator here, whatever the
                ' machine locale. The decimal part takes the same sign as the integer part.
                If Double.TryParse(ic, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, tmpNumber) Then myNumber = myNumber + tmpNumber * Sign
            End If


            Return myNumber

        End Function
    End Class
    ''' <summary>
    ''' Μία οντότητα αναγνώρισης.
    ''' Με βάση την οντότητα, τον αριθμό που βάζει και 
    ''' αριθμητικής τάξης στοιχείο προτείνει ενέργεια στον αναγνωστήτα αριθμών
    ''' </summary>
    Public Class NumberRecognitionItem
        Public Name As String
        Public ItemType As Integer
        Public Const Type_Number = 0
        Public Const Type_Order = 1
        Public Const Type_Sign = 2
        Public Const Type_Decimal = 3

        Public Order As Double = 1.0
        Public Value As Integer
        Public Sign As Integer = 1
        Public Sub New()

        End Sub

        Public Sub New(ByRef Nam As String,
                       ByRef MyType As Integer,
                       ByVal myval As Integer,
                       ByRef Ord As Integer)
            ' The constructor takes value before order, but SetVals takes order before value. The
            ' arguments are swapped here on purpose to match.
            SetVals(Nam, MyType, Ord, myval)
        End Sub

        ''' <summary>
        ''' Ορισμός ιδιοτήτων βασικού στοιχείου αριθμού
        ''' </summary>
        Sub SetVals(ByRef Nam As String,
                    ByRef MyType As Integer,
                    ByRef Ord As Integer,
                    Optional ByVal MyVAl As Integer = 0)
            Name = Nam
            ItemType = MyType
            Order = Ord
            Value = MyVAl
        End Sub
    End Class


#End Region


End Module
