' Converts fixed-width 500-character text lines of five record kinds to objects and back. Each
' class inherits Record and implements three overrides. Deserialize cuts the line by a table of
' field widths and converts the numeric slices. Validate checks the raw line's length and records
' an error code, severity and Greek message in inherited fields. Serialize pads each field back to
' its width in the same order. The classes nest through list properties (TRIBAN_100 holds
' TRIBAN_200 items, which hold TRIBAN_300 items, which hold TRIBAN_400 items and one TRIBAN_700),
' but none of these methods reads or writes the child lists, so calling code must build the tree
' one line at a time.
Imports System.Text.RegularExpressions

''' <summary>
''' ΤΡ100 Record Type Class
''' </summary>
Public Class TRIBAN_100
    Inherits Record

#Region "Member Variables"
    ''' <summary>
    ''' Deserialize fills this with the raw 3-character slice, so the PadLeft(3) in Serialize only
    ''' adds zeros when a shorter code was assigned through the property.
    ''' </summary>
    Private mRecType As String
    ''' <summary>
    ''' Written as 5 zero-padded digits, e.g. 42 becomes "00042". CInt drops the leading zeros on
    ''' reading and Serialize restores them.
    ''' </summary>
    Private mCompanyCode As Integer
    ''' <summary>
    ''' Must be exactly 8 characters, because Serialize appends it unpadded and any other length
    ''' moves every later field. The pattern in Validate only matches 8-character values.
    ''' </summary>
    Private mFileType As String
    ''' <summary>
    ''' Held as a number of up to 8 digits and written zero-padded to 8.
    ''' </summary>
    Private mSystemDate As Integer
    Private mFileIncNumber As Integer
    ''' <summary>
    ''' Long because the 12-digit field can exceed Integer's maximum of 2,147,483,647.
    ''' </summary>
    Private mCreationDateTime As Long
    ''' <summary>
    ''' A Byte can reach 255, but the field is 2 characters wide, so only 0–99 keep the layout.
    ''' </summary>
    Private mFileTypeIndicator As Byte
    ''' <summary>
    ''' Deserialize keeps this slice's spaces, and Serialize pads it to 460 so the line totals 500.
    ''' </summary>
    Private mFiller As String
    ''' <summary>
    ''' Starts as an empty list so callers can Add child records at once. Serialize and Deserialize
    ''' never touch it.
    ''' </summary>
    Private mTRIBAN_200 As New List(Of TRIBAN_200)
    ''' <summary>
    ''' Created with the object and, like the list above, ignored by Serialize and Deserialize.
    ''' </summary>
    Private mTRIBAN_900 As New TRIBAN_900
#End Region

#Region "Properties"
    Public Property RecType() As String
        Get
            Return mRecType
        End Get
        Set(ByVal value As String)
            mRecType = value
        End Set
    End Property

    Public Property CompanyCode() As Integer
        Get
            Return mCompanyCode
        End Get
        Set(ByVal value As Integer)
            mCompanyCode = value
        End Set
    End Property

    Public Property FileType() As String
        Get
            Return mFileType
        End Get
        Set(ByVal value As String)
            mFileType = value
        End Set
    End Property

    Public Property SystemDate() As Integer
        Get
            Return mSystemDate
        End Get
        Set(ByVal value As Integer)
            mSystemDate = value
        End Set
    End Property

    Public Property FileIncNumber() As Integer
        Get
            Return mFileIncNumber
        End Get
        Set(ByVal value As Integer)
            mFileIncNumber = value
        End Set
    End Property

    Public Property CreationDateTime() As Long
        Get
            Return mCreationDateTime
        End Get
        Set(ByVal value As Long)
            mCreationDateTime = value
        End Set
    End Property

    Public Property FileTypeIndicator() As Byte
        Get
            Return mFileTypeIndicator
        End Get
        Set(ByVal value As Byte)
            mFileTypeIndicator = value
        End Set
    End Property

    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(ByVal value As String)
            mFiller = value
        End Set
    End Property

    Public Property TRIBAN_200() As List(Of TRIBAN_200)
        Get
            Return mTRIBAN_200
        End Get
        Set(ByVal value As List(Of TRIBAN_200))
            mTRIBAN_200 = value
        End Set
    End Property

    Public Property TRIBAN_900() As TRIBAN_900
        Get
            Return mTRIBAN_900
        End Get
        Set(ByVal value As TRIBAN_900)
            mTRIBAN_900 = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Checks the validity of the record's values
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        'ΤΡ100 Length Validation
        If strRecord.Length > 500 Then
            ' Only an over-long line is rejected. A shorter one passes, and Deserialize space-pads
            ' it later. The message says, in Greek, that the record could not be converted because
            ' its length is wrong.
            mErrorSeverity = ErrorSeverity.RecordError
            mErrorCode = "TRIBAN100"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        'ΤΡ100 File Type Validation
        Dim objRegex As New Regex("^TR014[IOR]00$", RegexOptions.IgnoreCase)
        ' Tests the FileType property, not strRecord, so Deserialize or the setter must run first.
        ' With FileType still Nothing, Regex.IsMatch raises ArgumentNullException. The pattern is
        ' anchored and case-insensitive, so "tr014o00" passes but a value with a trailing space
        ' fails.
        If Not objRegex.IsMatch(FileType) Then
            mErrorSeverity = ErrorSeverity.RecordError
            mErrorCode = "TRIBAN100"
            ' The Greek text says the 'File Type' field is in the wrong format.
            mErrorDescription = "Το πεδίο 'Τύπος Αρχείου' είναι σε λάθος μορφή."
            Return False
        End If

        ' A passing check does not clear the inherited error fields, so values from an earlier
        ' failed call stay.
        Return True
    End Function

    Public Overrides Function Serialize() As String
        Dim strSerializedTRIBAN_100 As String = String.Empty
        ' Fields are appended in the order and widths of the table in Deserialize:
        ' 3+5+8+8+2+12+2+460 = 500. A Nothing RecType or Filler throws NullReferenceException at
        ' its PadLeft or PadRight call.
        strSerializedTRIBAN_100 &= RecType.PadLeft(3, "0"c)
        strSerializedTRIBAN_100 &= CompanyCode.ToString.PadLeft(5, "0"c)
        ' A Nothing FileType concatenates as an empty string, which moves every later field 8
        ' places left.
        strSerializedTRIBAN_100 &= FileType
        strSerializedTRIBAN_100 &= SystemDate.ToString.PadLeft(8, "0"c)
        strSerializedTRIBAN_100 &= FileIncNumber.ToString.PadLeft(2, "0"c)
        ' Zero-padded to 12 digits, e.g. 5 becomes "000000000005". PadLeft never truncates, so a
        ' longer number lengthens the line.
        strSerializedTRIBAN_100 &= CreationDateTime.ToString.PadLeft(12, "0"c)
        strSerializedTRIBAN_100 &= FileTypeIndicator.ToString.PadLeft(2, "0"c)
        ' Left-aligned filler. Spaces are added on the right until the line reaches its fixed
        ' width.
        strSerializedTRIBAN_100 &= Filler.PadRight(460, " "c)
        Return strSerializedTRIBAN_100
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim objResults As New List(Of String)
        Dim intIndexer As Integer = 0
        ' Widths in field order. The third entry is FileType's 8 characters and the total is 500.
        Dim arrLengths() As Integer = {3, 5, 8, 8, 2, 12, 2, 460}
        ' A short line, e.g. one whose trailing blanks were trimmed, is space-padded to 500 so
        ' every Substring below stays in range. A longer line is not cut, and characters past
        ' position 500 are ignored.
        If strRecord.Length < arrLengths.Sum Then strRecord = strRecord.PadRight(arrLengths.Sum, " "c)
        For Each intLength In arrLengths
            ' intIndexer is the running start offset: 0, 3, 8, 16, 24, 26, 38, then 40 for the
            ' filler.
            objResults.Add(strRecord.Substring(intIndexer, intLength))
            intIndexer += intLength
        Next
        mRecType = objResults(0)
        ' CInt turns the digit slice into a number, e.g. "00042" gives 42. Unlike TRIBAN_400 and
        ' TRIBAN_700, no "0" is prefixed before converting.
        mCompanyCode = CInt(objResults(1))
        mFileType = objResults(2)
        mSystemDate = CInt(objResults(3))
        mFileIncNumber = CInt(objResults(4))
        ' CLng, since a 12-digit value can exceed the Integer range.
        mCreationDateTime = CLng(objResults(5))
        ' Two digits give at most 99, which always fits in a Byte.
        mFileTypeIndicator = CByte(objResults(6))
        ' The filler keeps its spaces, so Serialize writes it back unchanged.
        mFiller = objResults(7)
    End Sub
End Class

''' <summary>
''' ΤΡ200 Record Type Class
''' </summary>
Public Class TRIBAN_200
    Inherits Record

#Region "Member Variables"
    Private mRecType As String
    ''' <summary>
    ''' Long because the field is 15 digits, and 999,999,999,999,999 is beyond Integer but within
    ''' Long.
    ''' </summary>
    Private mCustomerCode As Long
    Private mFiller As String
    ''' <summary>
    ''' Empty list at creation. Child records are added by calling code, not by Deserialize.
    ''' </summary>
    Private mTRIBAN_300 As New List(Of TRIBAN_300)
    ''' <summary>
    ''' Created with the object and ignored by this class's Serialize and Deserialize.
    ''' </summary>
    Private mTRIBAN_800 As New TRIBAN_800
#End Region

#Region "Properties"
    Public Property RecType() As String
        Get
            Return mRecType
        End Get
        Set(ByVal value As String)
            mRecType = value
        End Set
    End Property

    Public Property CustomerCode() As Long
        Get
            Return mCustomerCode
        End Get
        Set(ByVal value As Long)
            mCustomerCode = value
        End Set
    End Property

    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(ByVal value As String)
            mFiller = value
        End Set
    End Property

    Public Property TRIBAN_300() As List(Of TRIBAN_300)
        Get
            Return mTRIBAN_300
        End Get
        Set(ByVal value As List(Of TRIBAN_300))
            mTRIBAN_300 = value
        End Set
    End Property

    Public Property TRIBAN_800() As TRIBAN_800
        Get
            Return mTRIBAN_800
        End Get
        Set(ByVal value As TRIBAN_800)
            mTRIBAN_800 = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Checks the validity of the record's values
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        'ΤΡ200 Length Validation
        If strRecord.Length > 500 Then
            ' A length problem here uses RecordError, as in TRIBAN_100 and TRIBAN_300, while
            ' TRIBAN_400 and TRIBAN_700 use Warning. The Greek text is the same wrong-length
            ' message.
            mErrorSeverity = ErrorSeverity.RecordError
            mErrorCode = "TRIBAN200"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True
    End Function

    Public Overrides Function Serialize() As String
        Dim strSerializedTRIBAN_200 As String = String.Empty
        ' Reads the backing fields directly rather than the properties. Widths are 3+15+482 = 500,
        ' e.g. a customer code of 1234 becomes "000000000001234".
        strSerializedTRIBAN_200 &= mRecType.PadLeft(3, "0"c)
        strSerializedTRIBAN_200 &= mCustomerCode.ToString.PadLeft(15, "0"c)
        ' A Nothing filler throws here, so it must be set before Serialize is called.
        strSerializedTRIBAN_200 &= mFiller.PadRight(482, " "c)
        Return strSerializedTRIBAN_200
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim objResults As New List(Of String)
        Dim intIndexer As Integer = 0
        ' The slices start at offsets 0, 3 and 18.
        Dim arrLengths() As Integer = {3, 15, 482}
        If strRecord.Length < arrLengths.Sum Then strRecord = strRecord.PadRight(arrLengths.Sum, " "c)
        For Each intLength In arrLengths
            objResults.Add(strRecord.Substring(intIndexer, intLength))
            intIndexer += intLength
        Next
        mRecType = objResults(0)
        ' CLng reads the 15-digit slice, e.g. "000000000001234" gives 1234.
        mCustomerCode = CLng(objResults(1))
        mFiller = objResults(2)
    End Sub
End Class

''' <summary>
''' ΤΡ300 Record Type Class
''' </summary>
Public Class TRIBAN_300
    Inherits Record

#Region "Member Variables"
    Private mRecType As String
    ''' <summary>
    ''' Three-digit zero-padded numeric field, like ProductCode below.
    ''' </summary>
    Private mPaymentCategory As Integer
    Private mProductCode As Integer
    ''' <summary>
    ''' Stored as a number and written as 8 zero-padded digits.
    ''' </summary>
    Private mTransactionDate As Long
    ''' <summary>
    ''' Account text left-aligned in 27 characters, like the supplementary account field below.
    ''' </summary>
    Private mAlphaBankDebitAccount As String
    Private mCurrencyISOCode As String
    ''' <summary>
    ''' The three Byte indicators are written in one character each, so only 0–9 keep the layout. A
    ''' value of 12 writes two characters and moves every later field one place right.
    ''' </summary>
    Private mCumulativeChargeIndicator As Byte
    Private mTotalChargeIndicator As Byte
    Private mReasonIndicator As Byte
    ''' <summary>
    ''' The two fixed-reason fields are 20-character text, kept with their padding spaces after
    ''' Deserialize.
    ''' </summary>
    Private mFixedReasonDebit As String
    Private mFixedReasonCredit As String
    Private mSuppAlphaBankDebitAccount As String
    Private mFiller As String
    ''' <summary>
    ''' Empty at creation and filled only by calling code.
    ''' </summary>
    Private mTRIBAN_400 As New List(Of TRIBAN_400)
    ''' <summary>
    ''' One instance per TRIBAN_300, ignored by this class's Serialize and Deserialize.
    ''' </summary>
    Private mTRIBAN_700 As New TRIBAN_700
#End Region

#Region "Properties"
    Public Property RecType() As String
        Get
            Return mRecType
        End Get
        Set(ByVal value As String)
            mRecType = value
        End Set
    End Property

    Public Property PaymentCategory() As Integer
        Get
            Return mPaymentCategory
        End Get
        Set(ByVal value As Integer)
            mPaymentCategory = value
        End Set
    End Property

    Public Property ProductCode() As Integer
        Get
            Return mProductCode
        End Get
        Set(ByVal value As Integer)
            mProductCode = value
        End Set
    End Property

    Public Property TransactionDate() As Long
        Get
            Return mTransactionDate
        End Get
        Set(ByVal value As Long)
            mTransactionDate = value
        End Set
    End Property

    Public Property AlphaBankDebitAccount() As String
        Get
            Return mAlphaBankDebitAccount
        End Get
        Set(ByVal value As String)
            mAlphaBankDebitAccount = value
        End Set
    End Property

    Public Property CurrencyISOCode() As String
        Get
            Return mCurrencyISOCode
        End Get
        Set(ByVal value As String)
            mCurrencyISOCode = value
        End Set
    End Property

    Public Property CumulativeChargeIndicator() As Byte
        Get
            Return mCumulativeChargeIndicator
        End Get
        Set(ByVal value As Byte)
            mCumulativeChargeIndicator = value
        End Set
    End Property

    Public Property TotalChargeIndicator() As Byte
        Get
            Return mTotalChargeIndicator
        End Get
        Set(ByVal value As Byte)
            mTotalChargeIndicator = value
        End Set
    End Property

    Public Property ReasonIndicator() As Byte
        Get
            Return mReasonIndicator
        End Get
        Set(ByVal value As Byte)
            mReasonIndicator = value
        End Set
    End Property

    Public Property FixedReasonDebit() As String
        Get
            Return mFixedReasonDebit
        End Get
        Set(ByVal value As String)
            mFixedReasonDebit = value
        End Set
    End Property

    Public Property FixedReasonCredit() As String
        Get
            Return mFixedReasonCredit
        End Get
        Set(ByVal value As String)
            mFixedReasonCredit = value
        End Set
    End Property

    Public Property SuppAlphaBankDebitAccount() As String
        Get
            Return mSuppAlphaBankDebitAccount
        End Get
        Set(ByVal value As String)
            mSuppAlphaBankDebitAccount = value
        End Set
    End Property

    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(ByVal value As String)
            mFiller = value
        End Set
    End Property

    Public Property TRIBAN_400() As List(Of TRIBAN_400)
        Get
            Return mTRIBAN_400
        End Get
        Set(ByVal value As List(Of TRIBAN_400))
            mTRIBAN_400 = value
        End Set
    End Property

    Public Property TRIBAN_700() As TRIBAN_700
        Get
            Return mTRIBAN_700
        End Get
        Set(ByVal value As TRIBAN_700)
            mTRIBAN_700 = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Checks the validity of the record's values
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        'ΤΡ300 Length Validation
        If strRecord.Length > 500 Then
            ' Same wrong-length rule and RecordError severity as TRIBAN_100 and TRIBAN_200.
            mErrorSeverity = ErrorSeverity.RecordError
            mErrorCode = "TRIBAN300"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True
    End Function

    Public Overrides Function Serialize() As String
        Dim strSerializedTRIBAN_300 As String = String.Empty
        ' RecType is already a String, so ToString returns it unchanged. The 13 widths add up to
        ' 500.
        strSerializedTRIBAN_300 &= RecType.ToString.PadLeft(3, "0"c)
        strSerializedTRIBAN_300 &= PaymentCategory.ToString.PadLeft(3, "0"c)
        strSerializedTRIBAN_300 &= ProductCode.ToString.PadLeft(3, "0"c)
        strSerializedTRIBAN_300 &= TransactionDate.ToString.PadLeft(8, "0"c)
        ' Text fields are left-aligned and space-padded, and numeric fields are right-aligned and
        ' zero-padded. Neither kind of padding truncates, so an over-long value lengthens the
        ' line.
        strSerializedTRIBAN_300 &= AlphaBankDebitAccount.PadRight(27, " "c)
        strSerializedTRIBAN_300 &= CurrencyISOCode.PadRight(3, " "c)
        ' PadLeft(1) only matters for an empty string, and a Byte's text is never empty, so this
        ' writes the digits as they are.
        strSerializedTRIBAN_300 &= CumulativeChargeIndicator.ToString.PadLeft(1, "0"c)
        strSerializedTRIBAN_300 &= TotalChargeIndicator.ToString.PadLeft(1, "0"c)
        strSerializedTRIBAN_300 &= ReasonIndicator.ToString.PadLeft(1, "0"c)
        strSerializedTRIBAN_300 &= FixedReasonDebit.PadRight(20, " "c)
        strSerializedTRIBAN_300 &= FixedReasonCredit.PadRight(20, " "c)
        strSerializedTRIBAN_300 &= SuppAlphaBankDebitAccount.PadRight(27, " "c)
        ' The filler takes the remaining 383 characters after the 117 used by the earlier fields.
        strSerializedTRIBAN_300 &= Filler.PadRight(383, " "c)
        Return strSerializedTRIBAN_300
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim objResults As New List(Of String)
        Dim intIndexer As Integer = 0
        ' Start offsets are 0, 3, 6, 9, 17, 44, 47, 48, 49, 50, 70, 90 and 117.
        Dim arrLengths() As Integer = {3, 3, 3, 8, 27, 3, 1, 1, 1, 20, 20, 27, 383}
        If strRecord.Length < arrLengths.Sum Then strRecord = strRecord.PadRight(arrLengths.Sum, " "c)
        For Each intLength In arrLengths
            objResults.Add(strRecord.Substring(intIndexer, intLength))
            intIndexer += intLength
        Next
        mRecType = objResults(0)
        mPaymentCategory = CInt(objResults(1))
        mProductCode = CInt(objResults(2))
        ' CLng reads the 8-digit slice as a number, dropping any leading zeros.
        mTransactionDate = CLng(objResults(3))
        mAlphaBankDebitAccount = objResults(4)
        mCurrencyISOCode = objResults(5)
        ' CByte on a one-character slice, e.g. "3" gives 3.
        mCumulativeChargeIndicator = CByte(objResults(6))
        mTotalChargeIndicator = CByte(objResults(7))
        mReasonIndicator = CByte(objResults(8))
        mFixedReasonDebit = objResults(9)
        mFixedReasonCredit = objResults(10)
        mSuppAlphaBankDebitAccount = objResults(11)
        mFiller = objResults(12)
    End Sub
End Class

''' <summary>
''' ΤΡ400 Record Type Class
''' </summary>
Public Class TRIBAN_400
    Inherits Record

#Region "Member Variables"
    Private mRecType As String
    Private mCreditAccount As String
    ''' <summary>
    ''' Held in currency units. The file field stores whole hundredths, and Serialize and
    ''' Deserialize convert between the two.
    ''' </summary>
    Private mCreditAmount As Double
    Private mReceptionBank As Integer
    Private mBICReceptionBank As String
    Private mDetailedCreditReason As String
    Private mDetailedDebitReason As String
    Private mCompanyRegNum As String
    Private mCompanyRefCode As String
    Private mAlphaBankTransCode As String
    Private mAssignorName As String
    Private mRemittanceInfo As String
    Private mBeneficiaryName As String
    ''' <summary>
    ''' Written as 2 zero-padded digits, so values above 99 would widen the line.
    ''' </summary>
    Private mPaymentStatus As Byte
    ''' <summary>
    ''' Written as 3 zero-padded digits, e.g. 7 becomes "007".
    ''' </summary>
    Private mRejectionCode As Integer
    Private mDiasCreditTransferCode As String
    Private mExpensesIndicator As String
    ''' <summary>
    ''' The two fee fields use the same hundredths encoding as CreditAmount.
    ''' </summary>
    Private mAlphaBankFees As Double
    Private mFees As Double
    Private mFiller As String
#End Region

#Region "Properties"
    Public Property RecType() As String
        Get
            Return mRecType
        End Get
        Set(ByVal value As String)
            mRecType = value
        End Set
    End Property

    Public Property CreditAccount() As String
        Get
            Return mCreditAccount
        End Get
        Set(ByVal value As String)
            mCreditAccount = value
        End Set
    End Property

    Public Property CreditAmount() As Double
        Get
            Return mCreditAmount
        End Get
        Set(ByVal value As Double)
            mCreditAmount = value
        End Set
    End Property

    Public Property ReceptionBank() As Integer
        Get
            Return mReceptionBank
        End Get
        Set(ByVal value As Integer)
            mReceptionBank = value
        End Set
    End Property

    Public Property BICReceptionBank() As String
        Get
            Return mBICReceptionBank
        End Get
        Set(ByVal value As String)
            mBICReceptionBank = value
        End Set
    End Property

    Public Property DetailedCreditReason() As String
        Get
            Return mDetailedCreditReason
        End Get
        Set(ByVal value As String)
            mDetailedCreditReason = value
        End Set
    End Property

    Public Property DetailedDebitReason() As String
        Get
            Return mDetailedDebitReason
        End Get
        Set(ByVal value As String)
            mDetailedDebitReason = value
        End Set
    End Property

    Public Property CompanyRegNum() As String
        Get
            Return mCompanyRegNum
        End Get
        Set(ByVal value As String)
            mCompanyRegNum = value
        End Set
    End Property

    Public Property CompanyRefCode() As String
        Get
            Return mCompanyRefCode
        End Get
        Set(ByVal value As String)
            mCompanyRefCode = value
        End Set
    End Property

    Public Property AlphaBankTransCode() As String
        Get
            Return mAlphaBankTransCode
        End Get
        Set(ByVal value As String)
            mAlphaBankTransCode = value
        End Set
    End Property

    Public Property AssignorName() As String
        Get
            Return mAssignorName
        End Get
        Set(ByVal value As String)
            mAssignorName = value
        End Set
    End Property

    Public Property RemittanceInfo() As String
        Get
            Return mRemittanceInfo
        End Get
        Set(ByVal value As String)
            mRemittanceInfo = value
        End Set
    End Property

    Public Property BeneficiaryName() As String
        Get
            Return mBeneficiaryName
        End Get
        Set(ByVal value As String)
            mBeneficiaryName = value
        End Set
    End Property

    Public Property PaymentStatus() As Byte
        Get
            Return mPaymentStatus
        End Get
        Set(ByVal value As Byte)
            mPaymentStatus = value
        End Set
    End Property

    Public Property RejectionCode() As Integer
        Get
            Return mRejectionCode
        End Get
        Set(ByVal value As Integer)
            mRejectionCode = value
        End Set
    End Property

    Public Property DiasCreditTransferCode() As String
        Get
            Return mDiasCreditTransferCode
        End Get
        Set(ByVal value As String)
            mDiasCreditTransferCode = value
        End Set
    End Property

    Public Property ExpensesIndicator() As String
        Get
            Return mExpensesIndicator
        End Get
        Set(ByVal value As String)
            mExpensesIndicator = value
        End Set
    End Property

    Public Property AlphaBankFees() As Double
        Get
            Return mAlphaBankFees
        End Get
        Set(ByVal value As Double)
            mAlphaBankFees = value
        End Set
    End Property

    Public Property Fees() As Double
        Get
            Return mFees
        End Get
        Set(ByVal value As Double)
            mFees = value
        End Set
    End Property

    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(ByVal value As String)
            mFiller = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Checks the validity of the record's values
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        'ΤΡ400 Length Validation
        If strRecord.Length > 500 Then
            ' A wrong length here is only a Warning, unlike the RecordError of TRIBAN_100 to
            ' TRIBAN_300, but Validate still returns False.
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "TRIBAN400"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True
    End Function

    Public Overrides Function Serialize() As String
        Dim strSerializedTRIBAN_400 As String = String.Empty
        ' The 20 fields total 500 characters, in the same order as the width table in Deserialize.
        strSerializedTRIBAN_400 &= mRecType.PadLeft(3, "0"c)
        strSerializedTRIBAN_400 &= mCreditAccount.PadRight(34, " "c)
        ' Amounts are written in hundredths with no decimal point. For example, 123.45 becomes
        ' 12345, padded to "000000000012345". The product is rounded to whole hundredths, so the
        ' field holds digits only.
        strSerializedTRIBAN_400 &= Math.Round(mCreditAmount * 100).ToString("0").PadLeft(15, "0"c)
        ' Written as 3 zero-padded digits, e.g. 14 becomes "014".
        strSerializedTRIBAN_400 &= mReceptionBank.ToString.PadLeft(3, "0"c)
        strSerializedTRIBAN_400 &= mBICReceptionBank.PadRight(11, " "c)
        strSerializedTRIBAN_400 &= mDetailedCreditReason.PadRight(20, " "c)
        strSerializedTRIBAN_400 &= mDetailedDebitReason.PadRight(20, " "c)
        strSerializedTRIBAN_400 &= mCompanyRegNum.PadRight(30, " "c)
        strSerializedTRIBAN_400 &= mCompanyRefCode.PadRight(20, " "c)
        strSerializedTRIBAN_400 &= mAlphaBankTransCode.PadRight(20, " "c)
        strSerializedTRIBAN_400 &= mAssignorName.PadRight(35, " "c)
        strSerializedTRIBAN_400 &= mRemittanceInfo.PadRight(80, " "c)
        strSerializedTRIBAN_400 &= mBeneficiaryName.PadRight(35, " "c)
        strSerializedTRIBAN_400 &= mPaymentStatus.ToString.PadLeft(2, "0"c)
        strSerializedTRIBAN_400 &= mRejectionCode.ToString.PadLeft(3, "0"c)
        strSerializedTRIBAN_400 &= mDiasCreditTransferCode.PadRight(3, " "c)
        strSerializedTRIBAN_400 &= mExpensesIndicator.PadRight(3, " "c)
        ' Math.Round uses banker's rounding by default, so a fee of 0.125 becomes 12.5 and then
        ' 12, not 13, hundredths.
        strSerializedTRIBAN_400 &= Math.Round(mAlphaBankFees * 100).ToString("0").PadLeft(15, "0"c)
        strSerializedTRIBAN_400 &= Math.Round(mFees * 100).ToString("0").PadLeft(15, "0"c)
        ' The filler takes the last 133 characters, from offset 367.
        strSerializedTRIBAN_400 &= mFiller.PadRight(133, " "c)
        Return strSerializedTRIBAN_400
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim objResults As New List(Of String)
        Dim intIndexer As Integer = 0
        ' The amount slice starts at offset 37, the two fee slices at 337 and 352, and the filler
        ' at 367.
        Dim arrLengths() As Integer = {3, 34, 15, 3, 11, 20, 20, 30, 20, 20, 35, 80, 35, 2, 3, 3, 3, 15, 15, 133}
        If strRecord.Length < arrLengths.Sum Then strRecord = strRecord.PadRight(arrLengths.Sum, " "c)
        For Each intLength In arrLengths
            objResults.Add(strRecord.Substring(intIndexer, intLength))
            intIndexer += intLength
        Next
        mRecType = objResults(0)
        mCreditAccount = objResults(1)
        ' Reverses the hundredths encoding. "000000000012345" becomes "0000000000012345", which
        ' reads as 12345 and divides by 100 to 123.45. The prefixed "0" does not change the value
        ' of a digit field.
        mCreditAmount = CDbl("0" & objResults(2)) / 100
        ' The same "0" prefix is used for every numeric slice in this method. "0" & "014" is
        ' "0014", read as 14.
        mReceptionBank = CInt("0" & objResults(3))
        mBICReceptionBank = objResults(4)
        mDetailedCreditReason = objResults(5)
        mDetailedDebitReason = objResults(6)
        mCompanyRegNum = objResults(7)
        mCompanyRefCode = objResults(8)
        mAlphaBankTransCode = objResults(9)
        mAssignorName = objResults(10)
        mRemittanceInfo = objResults(11)
        mBeneficiaryName = objResults(12)
        ' A two-digit slice such as "05" becomes "005" and converts to 5.
        mPaymentStatus = CByte("0" & objResults(13))
        mRejectionCode = CInt("0" & objResults(14))
        mDiasCreditTransferCode = objResults(15)
        mExpensesIndicator = objResults(16)
        ' Fees are decoded like the credit amount, e.g. "000000000000150" gives 1.5.
        mAlphaBankFees = CDbl("0" & objResults(17)) / 100
        mFees = CDbl("0" & objResults(18)) / 100
        mFiller = objResults(19)
    End Sub
End Class

''' <summary>
''' ΤΡ700 Record Type Class
''' </summary>
Public Class TRIBAN_700
    Inherits Record

#Region "Member Variables"
    Private mRecType As String
    ''' <summary>
    ''' The four count fields are Long and written as 7 zero-padded digits.
    ''' </summary>
    Private mTotalRecords As Long
    ''' <summary>
    ''' The six amount fields are held in currency units and written as 15-digit hundredths.
    ''' </summary>
    Private mTotalAmount As Double
    Private mTotalAlphaBankPayments As Long
    Private mTotalAlphaBankPaymentsAmount As Double
    Private mTotalDiasPayments As Long
    Private mTotalDiasPaymentsAmount As Double
    Private mTotalRejections As Long
    Private mTotalRejectionsAmount As Double
    Private mTotalAlphaBankFees As Double
    Private mTotalDiasFees As Double
    Private mFiller As String
#End Region

#Region "Properties"
    Public Property RecType() As String
        Get
            Return mRecType
        End Get
        Set(ByVal value As String)
            mRecType = value
        End Set
    End Property

    Public Property TotalRecords() As Long
        Get
            Return mTotalRecords
        End Get
        Set(ByVal value As Long)
            mTotalRecords = value
        End Set
    End Property

    Public Property TotalAmount() As Double
        Get
            Return mTotalAmount
        End Get
        Set(ByVal value As Double)
            mTotalAmount = value
        End Set
    End Property

    Public Property TotalAlphaBankPayments() As Long
        Get
            Return mTotalAlphaBankPayments
        End Get
        Set(ByVal value As Long)
            mTotalAlphaBankPayments = value
        End Set
    End Property

    Public Property TotalAlphaBankPaymentsAmount() As Double
        Get
            Return mTotalAlphaBankPaymentsAmount
        End Get
        Set(ByVal value As Double)
            mTotalAlphaBankPaymentsAmount = value
        End Set
    End Property

    Public Property TotalDiasPayments() As Long
        Get
            Return mTotalDiasPayments
        End Get
        Set(ByVal value As Long)
            mTotalDiasPayments = value
        End Set
    End Property

    Public Property TotalDiasPaymentsAmount() As Double
        Get
            Return mTotalDiasPaymentsAmount
        End Get
        Set(ByVal value As Double)
            mTotalDiasPaymentsAmount = value
        End Set
    End Property

    Public Property TotalRejections() As Long
        Get
            Return mTotalRejections
        End Get
        Set(ByVal value As Long)
            mTotalRejections = value
        End Set
    End Property

    Public Property TotalRejectionsAmount() As Double
        Get
            Return mTotalRejectionsAmount
        End Get
        Set(ByVal value As Double)
            mTotalRejectionsAmount = value
        End Set
    End Property

    Public Property TotalAlphaBankFees() As Double
        Get
            Return mTotalAlphaBankFees
        End Get
        Set(ByVal value As Double)
            mTotalAlphaBankFees = value
        End Set
    End Property

    Public Property TotalDiasFees() As Double
        Get
            Return mTotalDiasFees
        End Get
        Set(ByVal value As Double)
            mTotalDiasFees = value
        End Set
    End Property

    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(ByVal value As String)
            mFiller = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Checks the validity of the record's values
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        'ΤΡ700 Length Validation
        If strRecord.Length > 500 Then
            ' Like TRIBAN_400, a wrong length is reported as a Warning but still makes Validate
            ' return False.
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "TRIBAN700"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True
    End Function

    Public Overrides Function Serialize() As String
        Dim strSerializedTRIBAN_700 As String = String.Empty
        strSerializedTRIBAN_700 &= mRecType.PadLeft(3, "0"c)
        ' A count of 42 becomes "0000042". A count above 9,999,999 would exceed 7 digits and widen
        ' the line.
        strSerializedTRIBAN_700 &= mTotalRecords.ToString.PadLeft(7, "0"c)
        ' Same hundredths encoding as TRIBAN_400, e.g. 1000.5 becomes 100050, written as
        ' "000000000100050".
        strSerializedTRIBAN_700 &= Math.Round(mTotalAmount * 100).ToString("0").PadLeft(15, "0"c)
        strSerializedTRIBAN_700 &= mTotalAlphaBankPayments.ToString.PadLeft(7, "0"c)
        strSerializedTRIBAN_700 &= Math.Round(mTotalAlphaBankPaymentsAmount * 100).ToString("0").PadLeft(15, "0"c)
        strSerializedTRIBAN_700 &= mTotalDiasPayments.ToString.PadLeft(7, "0"c)
        strSerializedTRIBAN_700 &= Math.Round(mTotalDiasPaymentsAmount * 100).ToString("0").PadLeft(15, "0"c)
        strSerializedTRIBAN_700 &= mTotalRejections.ToString.PadLeft(7, "0"c)
        strSerializedTRIBAN_700 &= Math.Round(mTotalRejectionsAmount * 100).ToString("0").PadLeft(15, "0"c)
        strSerializedTRIBAN_700 &= Math.Round(mTotalAlphaBankFees * 100).ToString("0").PadLeft(15, "0"c)
        strSerializedTRIBAN_700 &= Math.Round(mTotalDiasFees * 100).ToString("0").PadLeft(15, "0"c)
        ' Widths add up as 3 + 4×7 + 6×15 + 379 = 500.
        strSerializedTRIBAN_700 &= mFiller.PadRight(379, " "c)
        Return strSerializedTRIBAN_700
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim objResults As New List(Of String)
        Dim intIndexer As Integer = 0
        ' Start offsets are 0, 3, 10, 25, 32, 47, 54, 69, 76, 91, 106 and 121.
        Dim arrLengths() As Integer = {3, 7, 15, 7, 15, 7, 15, 7, 15, 15, 15, 379}
        If strRecord.Length < arrLengths.Sum Then strRecord = strRecord.PadRight(arrLengths.Sum, " "c)
        For Each intLength In arrLengths
            objResults.Add(strRecord.Substring(intIndexer, intLength))
            intIndexer += intLength
        Next
        mRecType = objResults(0)
        ' "0" & "0000042" reads as 42. The prefix does not change a digit field's value.
        mTotalRecords = CLng("0" & objResults(1))
        ' The amount slice is read as whole hundredths and divided by 100, e.g. "000000000100050"
        ' gives 1000.5.
        mTotalAmount = CDbl("0" & objResults(2)) / 100
        mTotalAlphaBankPayments = CLng("0" & objResults(3))
        mTotalAlphaBankPaymentsAmount = CDbl("0" & objResults(4)) / 100
        mTotalDiasPayments = CLng("0" & objResults(5))
        mTotalDiasPaymentsAmount = CDbl("0" & objResults(6)) / 100
        mTotalRejections = CLng("0" & objResults(7))
        mTotalRejectionsAmount = CDbl("0" & objResults(8)) / 100
        mTotalAlphaBankFees = CDbl("0" & objResults(9)) / 100
        mTotalDiasFees = CDbl("0" & objResults(10)) / 100
        ' The filler keeps its spaces, so a Deserialize then Serialize round trip writes the same
        ' 379 characters.
        mFiller = objResults(11)
    End Sub
End Class
