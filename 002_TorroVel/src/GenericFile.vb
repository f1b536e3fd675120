' Converts a file given as a stream from one file type to another. It picks the File subclass for
' the source type, hands it the stream and this object's settings, and then runs that subclass's
' ProcessFile followed by SaveFile. For several IBAN source types, Detect15DigitAccount first
' checks the stream; when it reports old-style 15-digit accounts, the non-IBAN class and source
' type are used instead. After each step the file's error code, messages and log are copied into
' this object's fields. Callers therefore read ErrorCode, ErrorMessage, ErrorMessageFriendly and
' ErrorListLogMessage once Convert returns, and must set CPayID, KXP, AA and the other settings
' before calling it.
Imports System.IO

''' <summary>
''' Generic Class For CapitalAPI
''' </summary>
''' <remarks></remarks>
<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1020")> _
Public Class GenericFile
#Region " Member Variables "
    ''' <summary>
    ''' Όνομα Αρχείου Προς Επεξεργασία
    ''' </summary>
    ''' <remarks></remarks>
    Protected mFileName As String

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
    ''' BatchBooking
    ''' </summary>
    ''' <remarks></remarks>
    Protected mBatchBooking As Boolean

    ''' <summary>
    ''' Excel Payment Type
    ''' </summary>
    ''' <remarks></remarks>
    Protected mExcelPaymentType As Long

    ''' <summary>
    ''' Error Code
    ''' </summary>
    ''' <remarks></remarks>
    Protected mErrorCode As Integer = 0

    ''' <summary>
    ''' Τεχνικό Μήνυμα
    ''' </summary>
    ''' <remarks></remarks>
    Protected mErrorMessage As String = String.Empty

    ''' <summary>
    ''' Error Msg Για Προβολή Στον Χρήστη
    ''' </summary>
    ''' <remarks></remarks>
    Protected mErrorListLog As New List(Of String)

    ''' <summary>
    ''' Error Msg Για Προβολή Στον Χρήστη
    ''' </summary>
    ''' <remarks></remarks>
    Protected mErrorMessageFriendly As String = String.Empty

    ''' <summary>
    ''' Bypass του ελέγχου για 737
    ''' </summary>
    ''' <remarks></remarks>
    Protected mByPass737 As Boolean = False
#End Region

#Region " Properties "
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
    ''' Error Message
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

#Region " Public Methods "
    ''' <summary>
    ''' Μετατροπή του Source Αρχείου στο Target
    ''' </summary>
    ''' <param name="fileStream">File Source</param>
    ''' <param name="SourceFileType">Source Type</param>
    ''' <param name="TargetFileType">Build Type</param>
    ''' <remarks></remarks>
    Public Function Convert(ByVal fileStream As Stream, ByVal SourceFileType As FileType, ByVal TargetFileType As FileType) As Byte()
        Dim result As Byte() = Nothing
        ' If the source type matches no case below, file stays Nothing; the first assignment after
        ' the Select then throws, and the Catch reports code 999.
        Dim file As File = Nothing
        Dim is15AccountNumber As Boolean

        Try
            ''Αρχικοποίηση του file

            Select Case SourceFileType
                ' The three plain AWB types share one class and differ only in the SourceFileType
                ' it is given.
                Case FileType.AWBPayroll, FileType.AWBSuppliers, FileType.AWBOther
                    file = New AWBFile
                Case FileType.AWBPayrollIBAN
                    file = New AWBIBANFile
                    ' Detect15DigitAccount is an instance method, so the IBAN object is built
                    ' first just to run the check; on True, both the class and the source type
                    ' fall back to their non-IBAN forms so that later steps read the old layout.
                    is15AccountNumber = file.Detect15DigitAccount(fileStream, SourceFileType)
                    If is15AccountNumber Then
                        file = New AWBFile
                        SourceFileType = FileType.AWBPayroll
                    End If
                Case FileType.AWBSuppliersIBAN
                    file = New AWBIBANFile
                    is15AccountNumber = file.Detect15DigitAccount(fileStream, SourceFileType)
                    If is15AccountNumber Then
                        file = New AWBFile
                        SourceFileType = FileType.AWBSuppliers
                    End If
                Case FileType.AWBOtherIBAN
                    file = New AWBIBANFile
                    is15AccountNumber = file.Detect15DigitAccount(fileStream, SourceFileType)
                    If is15AccountNumber Then
                        file = New AWBFile
                        SourceFileType = FileType.AWBOther
                    End If
                Case FileType.EVRIVIK
                    file = New EVRIVIKFile
                Case FileType.MFAIBAN
                    file = New MFAIBANFile
                    ' For MFAIBAN the check reads the second line: a line of at most 80
                    ' characters, or one whose IBAN at offset 80 fails the GR/GalroTor check, is
                    ' handled by EVRIVIKFile as EVRIVIK; a file with a single line makes
                    ' recList(1) throw, and the Catch reports it.
                    is15AccountNumber = file.Detect15DigitAccount(fileStream, SourceFileType)
                    If is15AccountNumber Then
                        file = New EVRIVIKFile
                        SourceFileType = FileType.EVRIVIK
                    End If
                Case FileType.EVRIVIKOutput
                    file = New EVRIVIKOutputFile
                Case FileType.EVRIVIKOutputIBAN
                    file = New EVRIVIKOutputIBANFile
                Case FileType.AwardRecall
                    file = New AwardRecallFile
                Case FileType.AwardRecallIBAN
                    file = New AwardRecallIBANFile
                Case FileType.Pain008
                    file = New Pain008File
                Case FileType.Camt055
                    file = New Camt055File
                Case FileType.TRIBAN
                    file = New TRIBANFile
                Case FileType.DirectDebit
                    file = New DirectDebitFile
                Case FileType.DirectDebitIBAN
                    file = New DirectDebitIBANFile
                    is15AccountNumber = file.Detect15DigitAccount(fileStream, SourceFileType)
                    If is15AccountNumber Then
                        file = New DirectDebitFile
                        SourceFileType = FileType.DirectDebit
                    End If
                Case FileType.ExcelDebit
                    file = New ExcelDebitFile
                Case FileType.ExcelDebitIBAN
                    file = New ExcelDebitIBANFile
                    is15AccountNumber = file.Detect15DigitAccount(fileStream, SourceFileType)
                    If is15AccountNumber Then
                        file = New ExcelDebitFile
                        SourceFileType = FileType.ExcelDebit
                    End If
                Case FileType.ExcelCredit
                    file = New ExcelCreditFile
                Case FileType.ExcelCreditIBAN
                    file = New ExcelCreditIBANFile
                    is15AccountNumber = file.Detect15DigitAccount(fileStream, SourceFileType)
                    If is15AccountNumber Then
                        file = New ExcelCreditFile
                        SourceFileType = FileType.ExcelCredit
                    End If
                ' Both DIAS types go to the IBAN class without an account check; in the same way,
                ' PAIN002 and Pain002REJ share Pain002File below.
                Case FileType.ExcelDIAS, FileType.ExcelDIASIBAN
                    file = New ExcelDIASIBANFile
                Case FileType.EmporikiCredit
                    file = New EmporikiCreditFile
                Case FileType.EmporikiCreditIBAN
                    file = New EmporikiCreditIBANFile
                    is15AccountNumber = file.Detect15DigitAccount(fileStream, SourceFileType)
                    If is15AccountNumber Then
                        file = New EmporikiCreditFile
                        SourceFileType = FileType.EmporikiCredit
                    End If
                Case FileType.EmporikiDebit
                    file = New EmporikiDebitFile
                Case FileType.EmporikiDebitIBAN
                    file = New EmporikiDebitIBANFile
                    is15AccountNumber = file.Detect15DigitAccount(fileStream, SourceFileType)
                    If is15AccountNumber Then
                        file = New EmporikiDebitFile
                        SourceFileType = FileType.EmporikiDebit
                    End If
                Case FileType.PAIN001
                    file = New Pain001File
                Case FileType.PAIN002, FileType.Pain002REJ
                    file = New Pain002File
                Case FileType.Alpha002
                    file = New Alpha002File
                Case FileType.SBatch
                    file = New SBatchFile
                Case FileType.SBatchIBAN
                    file = New SBatchIBANFile
            End Select

            ''Ανάθεση των παραμέτρων στο αντίγραφο του File

            file.FileName = FileName
            ' The stream already examined by Detect15DigitAccount is the one handed over for
            ' ProcessFile to load.
            file.FileStream = fileStream
            ' This may be the rewritten source type, so the file sees the non-IBAN type whenever
            ' the check made it fall back.
            file.SourceFileType = SourceFileType
            file.TargetFileType = TargetFileType
            file.CPayID = CPayID
            file.KXP = KXP
            file.AA = AA
            file.EmporikiAccount = EmporikiAccount
            file.BatchBooking = BatchBooking
            file.ExcelPaymentType = ExcelPaymentType
            file.ByPass737 = ByPass737

            ''Επεξεργασία του Αρχείου
            file.ProcessFile()
            mErrorCode = file.ErrorCode
            mErrorMessage = file.ErrorMessage
            ' The log is taken by reference, so this object and the file share one list, and
            ' entries added during SaveFile show up here too.
            mErrorListLog = file.ErrorListLogMessage
            mErrorMessageFriendly = file.ErrorMessageFriendly

            ' Only code 0 lets saving go ahead: warnings and informational findings leave the code
            ' at 0, while a record error (1) returns Nothing with the messages already copied.
            If ErrorCode = 0 Then
                ''Αποθήκευση του Αρχείου
                result = file.SaveFile()
                ' Errors from SaveFile are copied only when it sets a nonzero code, so a clean
                ' save keeps the state copied after ProcessFile.
                If file.ErrorCode <> 0 Then
                    mErrorCode = file.ErrorCode
                    mErrorMessage = file.ErrorMessage
                    mErrorListLog = file.ErrorListLogMessage
                    mErrorMessageFriendly = file.ErrorMessageFriendly
                End If

                ''Ανάθεση του Filename
                FileName = file.FileName
            End If
        Catch ex As Exception
            ' Catches exceptions that escape the chosen file or its selection, for example an
            ' index error in Detect15DigitAccount or a file left as Nothing; the log list is left
            ' as it was.
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Το αρχείο σας δεν παρελήφθη από την εφαρμογή. Παρακαλώ ελέγξτε την εγκυρότητα του αρχείου και επαναλάβετε τη διαδικασία ή επικοινωνήστε με εκπρόσωπο της Τραπέζης."
        End Try

        ' Nothing is returned whenever processing reported an error, an exception was caught, or
        ' SaveFile produced no output for the target type.
        Return result
    End Function
#End Region

End Class
