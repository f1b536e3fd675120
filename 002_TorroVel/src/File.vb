Imports TorroVel.Utils
Imports TorroVel.Utils.File

''' <summary>
''' Abstract Class Για Διαχείριση Αρχείων (Αυτός είναι ο κυριος Manager)
''' </summary>
''' <remarks></remarks>
Public MustInherit Class File
#Region " Member Variables "
    ''' <summary>
    ''' Τρέχουσα Εγγραφή
    ''' </summary>
    ''' <remarks></remarks>
    Protected mCurrentRow As Integer

    ''' <summary>
    ''' Όνομα Αρχείου Προς Επεξεργασία
    ''' </summary>
    ''' <remarks></remarks>
    Protected mFileName As String

    ''' <summary>
    ''' Error Severity
    ''' </summary>
    ''' <remarks></remarks>
    Protected mErrorSeverity As ErrorSeverity

    ''' <summary>
    ''' ErrorCode
    ''' </summary>
    ''' <remarks></remarks>
    Protected mErrorCode As Integer = 0

    ''' <summary>
    ''' Error Message
    ''' </summary>
    ''' <remarks></remarks>
    Protected mErrorMessage As String = String.Empty

    ''' <summary>
    ''' Error Message
    ''' </summary>
    ''' <remarks></remarks>
    Protected mErrorListLog As New List(Of String)

    ''' <summary>
    ''' Error Message
    ''' </summary>
    ''' <remarks></remarks>
    Protected mErrorMessageFriendly As String = String.Empty

    ''' <summary>
    ''' Συλλογή Εγγραφών του Αρχείου
    ''' </summary>
    ''' <remarks></remarks>
    Protected mFileRows As New List(Of String)

    ''' <summary>
    ''' Εγγραφές του Destination Αρχείου
    ''' </summary>
    ''' <remarks></remarks>
    Protected mDestinationFileRows As New List(Of String)

    ''' <summary>
    ''' Το Αρχείο Προς Επεξεργασία
    ''' </summary>
    ''' <remarks></remarks>
    Protected mFileStream As IO.Stream

    ''' <summary>
    ''' Source Build of FileType
    ''' </summary>
    ''' <remarks></remarks>
    Protected mSourceFileType As FileType

    ''' <summary>
    ''' Target Build of FileType
    ''' </summary>
    ''' <remarks></remarks>
    Protected mTargetFileType As FileType

    ''' <summary>
    ''' CpayID
    ''' </summary>
    ''' <remarks></remarks>
    Protected mCPayID As Long

    ''' <summary>
    ''' KXP
    ''' </summary>
    ''' <remarks></remarks>
    Protected mKXP As Long

    ''' <summary>
    ''' AA
    ''' </summary>
    ''' <remarks></remarks>
    Protected mAA As Long

    ''' <summary>
    ''' Λογαριασμός Εμπορικής
    ''' </summary>
    ''' <remarks></remarks>
    Protected mEmporikiAccount As String

    ''' <summary>
    ''' Batch Booking
    ''' </summary>
    ''' <remarks></remarks>
    Protected mBatchBooking As Boolean

    ''' <summary>
    ''' Παράμετρος Που Δηλώνει Τον Τύπο "Φυλλομετρητή" Του Excel
    ''' </summary>
    ''' <remarks></remarks>
    Protected mExcelPaymentType As Long

    ''' <summary>
    ''' Bypass του ελέγχου για 737
    ''' </summary>
    ''' <remarks></remarks>
    Protected mByPass737 As Boolean = False
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Επεξεργασία του Αρχείου
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Sub ProcessFile()

    ''' <summary>
    ''' Αποθήκευση του Αρχείου
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Function SaveFile() As Byte()
#End Region

#Region " Properties "
    ''' <summary>
    ''' Τρέχουσα Εγγραφή
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property CurrentRow() As Integer
        Get
            Return mCurrentRow
        End Get
    End Property

    ''' <summary>
    ''' Όνομα Αρχείου Προς Επεξεργασία
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Προκλήθηκε κάποιο Σφάλμα από την επεξεργασία του batch;
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ErrorSeverity() As ErrorSeverity
        Get
            Return mErrorSeverity
        End Get
    End Property

    ''' <summary>
    ''' Error Code
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mErrorCode
        End Get
    End Property

    ''' <summary>
    ''' Error Message
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return mErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Μήνυμα Λάθους Για Προβολή Στον Χρήστη
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ErrorListLogMessage() As List(Of String)
        Get
            Return mErrorListLog
        End Get
    End Property

    ''' <summary>
    ''' Μήνυμα Λάθους Για Προβολή Στον Χρήστη
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ErrorMessageFriendly() As String
        Get
            Return mErrorMessageFriendly
        End Get
    End Property

    ''' <summary>
    ''' Συλλογή Εγγραφών του Αρχείου
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileRows() As List(Of String)
        Get
            Return mFileRows
        End Get
    End Property

    ''' <summary>
    ''' Collection Εγγραφών του Destination Αρχείου
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DestinationFileRows() As List(Of String)
        Get
            Return mDestinationFileRows
        End Get
    End Property

    ''' <summary>
    ''' Το Αρχείο Προς Επεξεργασία
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FileStream() As IO.Stream
        Get
            Return mFileStream
        End Get
        Set(ByVal Value As IO.Stream)
            mFileStream = Value
        End Set
    End Property

    ''' <summary>
    ''' Source Build of FileType
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SourceFileType() As FileType
        Get
            Return mSourceFileType
        End Get
        Set(ByVal Value As FileType)
            mSourceFileType = Value
        End Set
    End Property

    ''' <summary>
    ''' Target Build of FileType
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TargetFileType() As FileType
        Get
            Return mTargetFileType
        End Get
        Set(ByVal Value As FileType)
            mTargetFileType = Value
        End Set
    End Property

    ''' <summary>
    ''' CPayID - Τα παραμετρικά δεδομένα που μετά στέλνονται από την CPay
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CPayID() As Long
        Get
            Return mCPayID
        End Get
        Set(ByVal Value As Long)
            mCPayID = Value
        End Set
    End Property

    ''' <summary>
    ''' KXP
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property KXP() As Long
        Get
            Return mKXP
        End Get
        Set(ByVal Value As Long)
            mKXP = Value
        End Set
    End Property

    ''' <summary>
    ''' AA
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AA() As Long
        Get
            Return mAA
        End Get
        Set(ByVal Value As Long)
            mAA = Value
        End Set
    End Property

    ''' <summary>
    ''' Λογαριασμός Εμπορικής
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EmporikiAccount() As String
        Get
            Return mEmporikiAccount
        End Get
        Set(ByVal Value As String)
            mEmporikiAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Batch Booking
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BatchBooking() As Boolean
        Get
            Return mBatchBooking
        End Get
        Set(ByVal Value As Boolean)
            mBatchBooking = Value
        End Set
    End Property

    ''' <summary>
    ''' Παράμετρος Που Δηλώνει Τον Τύπο "Φυλλομετρητή" Του Excel
    ''' </summary>
    ''' <value>Long</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ExcelPaymentType() As Long
        Get
            Return mExcelPaymentType
        End Get
        Set(ByVal Value As Long)
            mExcelPaymentType = Value
        End Set
    End Property

    ''' <summary>
    ''' Bypass του ελέγχου για 737
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ByPass737() As Boolean
        Get
            Return mByPass737
        End Get
        Set(ByVal Value As Boolean)
            mByPass737 = Value
        End Set
    End Property
#End Region

#Region " Helper Functions "
    ''' <summary>
    ''' Επιστρέφει την Τιμή Ενός XMLNode Από Ένα XMLDocument
    ''' </summary>
    ''' <param name="el">Το XElement</param>
    ''' <param name="ns">Το Namespace</param>
    ''' <param name="nodePath">Το Path του Node</param>
    Protected Function GetXMLNodeValue(ByVal el As XElement, ByVal ns As XNamespace, ByVal nodePath As String) As String
        ' Walks the path one child level per segment, with every segment in the same namespace ns.
        ' For example, "GrpHdr/MsgId" reads el.Element(ns + "GrpHdr").Element(ns + "MsgId").Value.
        ' Element returns the first matching direct child, so repeated names resolve to the first
        ' one.
        Dim returnValue As String = Nothing

        ' An empty path returns Nothing rather than the value of el itself.
        If nodePath = String.Empty Then Return returnValue

        Dim nodeNames() As String = nodePath.Split("/"c)
        For Each nodeName As String In nodeNames
            el = el.Element(ns + nodeName)
            ' A missing segment makes the whole lookup return Nothing, never the value of a
            ' partial match.
            If el Is Nothing Then Exit For
        Next

        If Not el Is Nothing Then
            ' XElement.Value joins the text of all descendants, so a path ending on a non-leaf
            ' element returns their concatenated text.
            returnValue = el.Value
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Διαχείρηση του Πιθανού 15Ψήφιου Αριθμού Λογαριασμού Ανάλογα με το Τύπο του Αρχείου
    ''' </summary>
    ''' <param name="fileStream">IO.Stream</param>
    ''' <param name="fileType">FileType</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function Detect15DigitAccount(ByVal fileStream As IO.Stream, ByVal fileType As FileType) As Boolean
        ' Returns True when an IBAN-typed file still holds old 15-digit accounts, and
        ' GenericFile.Convert then switches to the non-IBAN class. Only the first record (or cell
        ' D7 for Excel) is inspected. Types not listed below return False.
        Dim recList As New List(Of String)
        Dim result As Boolean = False
        Dim accountNumber As String
        Dim workBook As Aspose.Cells.Workbook

        Select Case fileType
            Case FileType.AWBPayrollIBAN, FileType.AWBSuppliersIBAN, FileType.AWBOtherIBAN
                recList = LoadTextFile(fileStream, ByPass737)
                ' The account is the first tab-separated field of the first row. A file with no
                ' rows throws here, and Convert's catch turns that into error 999.
                accountNumber = recList(0).Split(vbTab)(0)

                If accountNumber.Length = 15 AndAlso IsNumeric(accountNumber) Then
                    result = True
                End If
            Case FileType.MFAIBAN
                recList = LoadTextFile(fileStream, ByPass737)

                'Αν η Γραμμή Είναι Μικρότερη Τότε Επιστρέφει True
                If recList(1).Length <= 80 Then
                    result = True
                Else
                    ' The IBAN is read at offset 80 for 27 characters. A line of 81 to 106
                    ' characters is padded, so its IBAN fails the check below.
                    Dim accountNumberIban As String = recList(1).PadRight(107).Substring(80, 27)

                    ' The IBAN layout is accepted only when the line is at most 247 characters
                    ' long and the IBAN passes the GR/GalroTor check. Any other line falls back to
                    ' the old layout.
                    If recList(1).Length <= 247 AndAlso IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, accountNumberIban) Then
                        result = False
                    Else
                        'Αν το Ίδαν δεν είναι σωστό!
                        result = True
                    End If
                End If
            Case FileType.ExcelDebitIBAN
                workBook = LoadExcelFile(fileStream)
                ' Excel sheets carry the account in cell D7 of the first worksheet.
                accountNumber = workBook.Worksheets(0).Cells("D7").StringValue

                If accountNumber.Length = 15 AndAlso IsNumeric(accountNumber) Then
                    result = True
                End If
            Case FileType.ExcelCreditIBAN
                workBook = LoadExcelFile(fileStream)
                accountNumber = workBook.Worksheets(0).Cells("D7").StringValue

                If accountNumber.Length = 15 AndAlso IsNumeric(accountNumber) Then
                    result = True
                End If
            Case FileType.EmporikiCreditIBAN
                recList = LoadTextFile(fileStream, ByPass737)
                Dim number As String
                ' Characters 5 to 19 of the first row hold the account. Only IsNumeric is tested,
                ' not the length. The row must be at least 20 characters long, or Substring
                ' throws.
                number = recList(0).Substring(5, 15)

                If IsNumeric(number) Then
                    result = True
                Else
                    result = False
                End If
            Case FileType.EmporikiDebitIBAN
                recList = LoadTextFile(fileStream, ByPass737)
                Dim number As String
                number = recList(0).Substring(5, 15)

                If IsNumeric(number) Then
                    result = True
                Else
                    result = False
                End If
            Case FileType.DirectDebitIBAN
                recList = LoadTextFile(fileStream, ByPass737)
                Dim number As String
                ' Characters 60 to 74 of the first row hold the account, so that row needs at
                ' least 75 characters.
                number = recList(0).Substring(60, 15)

                If IsNumeric(number) Then
                    result = True
                Else
                    result = False
                End If
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Επιστρέφει Το Αντίστοιχο Τύπου Αρχείου Του AWB
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetAWBFileType() As String
        ' Source types outside the three AWB pairs return an empty string.
        Dim result As String = String.Empty

        Select Case SourceFileType
            Case FileType.AWBPayroll, FileType.AWBPayrollIBAN
                result = "02"
            Case FileType.AWBSuppliers, FileType.AWBSuppliersIBAN
                result = "03"
            Case FileType.AWBOther, FileType.AWBOtherIBAN
                result = "00"
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Επιστρέφει Την Αντίστοιχη Τιμή του Τύπου του Οντότητας που έχει περαστεί στο Target Field του SFIF
    ''' Από τον Τύπο Του Source Αρχειου
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetAWBToPainFileType() As String
        ' These are ISO 20022 purpose codes. Any other source type returns an empty string, which
        ' then goes into the target field as is.
        Dim result As String = String.Empty

        Select Case SourceFileType
            Case FileType.AWBPayroll, FileType.AWBPayrollIBAN
                result = "SALA"
            Case FileType.AWBSuppliers, FileType.AWBSuppliersIBAN
                result = "SUPP"
            Case FileType.AWBOther, FileType.AWBOtherIBAN
                result = "GDSV"
        End Select

        Return result
    End Function
#End Region

#Region " Error Handling Functions "
    ''' <summary>
    ''' Διαχειρίζεται τα λάθη που προκύπτουν απο την επεξεργασία μιας εγγραφής
    ''' </summary>
    ''' <param name="rec">Record</param>
    ''' <returns>Error Code</returns>
    ''' <remarks></remarks>
    Protected Function HandleRecordError(ByVal rec As Record) As Integer
        ' A critical error is recorded and then thrown. The caller's catch stops processing, and
        ' the return below is never reached.
        If rec.ErrorSeverity = TorroVel.ErrorSeverity.Critical Then
            mErrorSeverity = TorroVel.ErrorSeverity.Critical
            mErrorCode = 999
            mErrorMessage = rec.ErrorCode & ": " & rec.ErrorDescription
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."

            Throw New Exception(rec.ErrorCode & ": " & rec.ErrorDescription)
        ElseIf rec.ErrorSeverity = TorroVel.ErrorSeverity.RecordError Then
            ' Returns 1, so callers that test for a result above 0 stop at the first record error.
            ' The message is also added to the user log.
            mErrorSeverity = TorroVel.ErrorSeverity.RecordError
            mErrorCode = 1
            ' mCurrentRow is the 1-based line number kept by ProcessFile, including skipped empty
            ' lines.
            mErrorMessage = "Λάθος εγγραφή: Γραμμή " & mCurrentRow.ToString & ". " & rec.ErrorCode & " - " & rec.ErrorDescription
            mErrorMessageFriendly = "Λάθος εγγραφή: Γραμμή " & mCurrentRow.ToString & ". " & rec.ErrorCode & " - " & rec.ErrorDescription
            mErrorListLog.Add(mErrorMessageFriendly)
        ElseIf rec.ErrorSeverity = TorroVel.ErrorSeverity.Warning Then
            ' Warnings and informational notes return 0, so processing goes on. Because code,
            ' severity and messages are overwritten, they reflect the last handled record, not the
            ' worst one.
            mErrorSeverity = TorroVel.ErrorSeverity.Warning
            mErrorCode = 0
            mErrorMessage = ""
            mErrorMessageFriendly = ""
            mErrorListLog.Add("Προειδοποίηση: Γραμμή " & mCurrentRow.ToString & ". " & rec.ErrorCode & " - " & rec.ErrorDescription)
        ElseIf rec.ErrorSeverity = TorroVel.ErrorSeverity.Informational Then
            mErrorSeverity = TorroVel.ErrorSeverity.Informational
            mErrorCode = 0
            mErrorMessage = ""
            mErrorMessageFriendly = ""
            mErrorListLog.Add("Πληροφορία: Γραμμή " & mCurrentRow.ToString & ". " & rec.ErrorCode & " - " & rec.ErrorDescription)
        End If

        ' The code for a critical error is never returned, because that branch throws.
        Return mErrorCode
    End Function

    ''' <summary>
    ''' Διαχειρίζεται γενικά λάθη που προκύπτουν κατα την επεξεργασία του αρχείου
    ''' </summary>
    ''' <param name="ErrorSeverity">ErrorSeverity</param>
    ''' <param name="ErrorCode">Error Code</param>
    ''' <param name="ErrorMessage">Τεχνικό Μήνυμα Λάθους</param>
    ''' <param name="ErrorMessageFriendly">Μήνυμα Προς Προβολή Στον Χρήστη</param>
    ''' <remarks></remarks>
    Protected Sub HandleGenericError(ByVal ErrorSeverity As ErrorSeverity, ByVal ErrorCode As Integer, ByVal ErrorMessage As String, ByVal ErrorMessageFriendly As String)
        ' This replaces the current error state without adding to mErrorListLog and without
        ' throwing.
        mErrorSeverity = ErrorSeverity
        mErrorCode = ErrorCode
        mErrorMessage = ErrorMessage
        mErrorMessageFriendly = ErrorMessageFriendly
    End Sub

    ''' <summary>
    ''' A payment row with no group read before it is a record error of its line, logged as
    ''' HandleRecordError logs one.
    ''' </summary>
    Protected Sub HandleMissingGroup(ByVal fileClass As String, ByVal groupIncNum As Integer)
        HandleGenericError(TorroVel.ErrorSeverity.RecordError, 1, fileClass & ": No group record " & groupIncNum & ".", "Λάθος εγγραφή: Γραμμή " & mCurrentRow.ToString & ". Δεν υπάρχει ομάδα αποπληρωμής " & groupIncNum & ".")
        mErrorListLog.Add(mErrorMessageFriendly)
    End Sub
#End Region

#Region " FileName for XML files "
    ''' <summary>
    ''' CpayId(6)+KxP(5)+Date(8)+AA(3)+_+Suffix+.xml
    ''' </summary>
    ''' <param name="suffix">Το suffix αναλογα με το pain</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetFileName(ByVal suffix As String) As String
        ' Despite the summary, the name starts with "AMP". For example, CPayID 123, KXP 45 and AA
        ' 7 give "AMP" + "000123" + "00045" + yyyyMMdd + "007_" + suffix + ".xml".
        Dim result As String = String.Empty
        result += "AMP"
        ' PadLeft only pads and never truncates, so values wider than 6, 5 or 3 digits lengthen
        ' the name.
        result += CPayID.ToString.PadLeft(6, "0"c)
        result += KXP.ToString.PadLeft(5, "0"c)
        ' Uses the local date at the moment of saving.
        result += DateTime.Now.ToString("yyyyMMdd")
        result += AA.ToString.PadLeft(3, "0"c)
        result += "_" & suffix
        result += ".xml"

        Return result
    End Function
#End Region

End Class
