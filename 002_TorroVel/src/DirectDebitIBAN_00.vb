' Holds the header row of the IBAN direct-debit file as a fixed-width record of 400 characters.
' The widths are 1+7+8+2+20+2+20+27+8+3+12+4+286 = 400. Deserialize cuts a line into thirteen
' columns by those widths and converts them to typed fields. Serialize writes the fields back in
' the same order and widths, and Validate checks only the length.
Option Explicit On
Option Strict On


Public Class DirectDebitIBAN_00
    Inherits Record

#Region " Member Variables "

    Private mRecType As Byte                    '1
    Private mTapeNum As Long                    '7
    Private mCreationDate As Long               '8
    Private mCompanyCode As Byte                '2
    Private mCompanyName As String              '20
    Private mBankCode As Byte                   '2
    Private mBankName As String                 '20
    Private mCompanyAccount As String           '27
    Private mDebitDate As Long                  '8
    Private mISOCurrency As String              '3
    Private mSEPACode As String                 '12
    Private mDirectDebitType As String          '4
    Private mFiller As String                   '286

#End Region

#Region " Properties "

    Public Property RecType() As Byte

        Get
            Return mRecType
        End Get

        Set(ByVal value As Byte)

            mRecType = value

        End Set

    End Property

    Public Property TapeNum() As Long

        Get
            Return mTapeNum
        End Get

        Set(ByVal value As Long)

            mTapeNum = value

        End Set

    End Property

    Public Property CreationDate() As Long

        Get
            Return mCreationDate
        End Get

        Set(ByVal value As Long)

            mCreationDate = value

        End Set

    End Property

    Public Property CompanyCode() As Byte

        Get
            Return mCompanyCode
        End Get

        Set(ByVal value As Byte)

            mCompanyCode = value

        End Set

    End Property

    Public Property CompanyName() As String

        Get
            Return mCompanyName
        End Get

        Set(ByVal value As String)

            mCompanyName = value

        End Set

    End Property

    Public Property BankCode() As Byte

        Get
            Return mBankCode
        End Get

        Set(ByVal value As Byte)

            mBankCode = value

        End Set

    End Property

    Public Property BankName() As String

        Get
            Return mBankName
        End Get

        Set(ByVal value As String)

            mBankName = value

        End Set

    End Property

    Public Property CompanyAccount() As String

        Get
            Return mCompanyAccount
        End Get

        Set(ByVal value As String)

            mCompanyAccount = value

        End Set

    End Property

    Public Property DebitDate() As Long

        Get
            Return mDebitDate
        End Get

        Set(ByVal value As Long)

            mDebitDate = value

        End Set

    End Property

    Public Property ISOCurrency() As String

        Get
            Return mISOCurrency
        End Get

        Set(ByVal value As String)

            mISOCurrency = value

        End Set

    End Property

    Public Property SEPACode() As String

        Get
            Return mSEPACode
        End Get

        Set(ByVal value As String)

            mSEPACode = value

        End Set

    End Property

    Public Property DirectDebitType() As String

        Get
            Return mDirectDebitType
        End Get

        Set(ByVal value As String)

            mDirectDebitType = value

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
    ''' Only lines longer than 400 characters are rejected, as a warning coded with the class name;
    ''' shorter lines pass because Deserialize pads them.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean

        If strRecord.Length > 400 Then
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "DirectDebitIBAN_00"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Numbers are left-padded with zeros and text right-padded with spaces, so TapeNum 42 becomes
    ''' "0000042". Padding never truncates, so a value longer than its width shifts every later
    ''' column. Every string field must be set first, since methods are called on each.
    ''' </summary>
    Public Overrides Function Serialize() As String

        Dim strSerializedRecord As String = String.Empty

        strSerializedRecord &= mRecType.ToString().PadLeft(1, "0"c) ' 1
        strSerializedRecord &= mTapeNum.ToString().PadLeft(7, "0"c) ' 7
        strSerializedRecord &= mCreationDate.ToString().PadLeft(8, "0"c) ' 8
        strSerializedRecord &= mCompanyCode.ToString().PadLeft(2, "0"c) ' 2
        strSerializedRecord &= mCompanyName.PadRight(20, " "c) ' 20
        strSerializedRecord &= mBankCode.ToString().PadLeft(2, "0"c) ' 2
        strSerializedRecord &= mBankName.PadRight(20, " "c) ' 20
        ' The account is zero-padded on the left to 27 characters, unlike the other text fields.
        strSerializedRecord &= mCompanyAccount.PadLeft(27, "0"c) ' 27
        strSerializedRecord &= mDebitDate.ToString().PadLeft(8, "0"c) ' 8
        strSerializedRecord &= mISOCurrency.ToString().PadRight(3, " "c) ' 3
        strSerializedRecord &= mSEPACode.PadRight(12, " "c) ' 12
        ' This field is right-padded with "0" instead of spaces, so an empty type is written as
        ' "0000".
        strSerializedRecord &= mDirectDebitType.PadRight(4, "0"c) ' 4
        strSerializedRecord &= mFiller.PadRight(286, " "c) ' 286
        ' The row carries its own CR LF line break.
        strSerializedRecord &= vbCrLf

        Return strSerializedRecord

    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)

        Dim lstColumns As New List(Of String)
        Dim intColumnPosition As Integer = 0

        ' These widths must stay in the same order as the fields written by Serialize.
        Dim intColumnLengths() As Integer = {1, 7, 8, 2, 20, 2, 20, 27, 8, 3, 12, 4, 286}

        ' Short lines are padded with spaces to 400 so every Substring below stays in range;
        ' characters past position 400 are ignored.
        If strRecord.Length < intColumnLengths.Sum() Then
            strRecord = strRecord.PadRight(intColumnLengths.Sum(), " "c)
        End If

        For Each intColumnLength As Integer In intColumnLengths

            lstColumns.Add(strRecord.Substring(intColumnPosition, intColumnLength))
            intColumnPosition += intColumnLength
        Next

        ' Prefixing "0" lets an all-blank numeric column convert to 0; a column with non-digit
        ' text still throws.
        mRecType = CByte("0" & lstColumns(0))
        mTapeNum = CLng("0" & lstColumns(1))
        mCreationDate = CLng("0" & lstColumns(2))
        mCompanyCode = CByte("0" & lstColumns(3))
        ' Text columns keep their padding spaces, which is why GetPain008 trims values such as
        ' DirectDebitType before comparing them.
        mCompanyName = lstColumns(4)
        mBankCode = CByte("0" & lstColumns(5))
        mBankName = lstColumns(6)
        mCompanyAccount = lstColumns(7)
        mDebitDate = CLng("0" & lstColumns(8))
        mISOCurrency = lstColumns(9)
        mSEPACode = lstColumns(10)
        mDirectDebitType = lstColumns(11)
        mFiller = lstColumns(12)

    End Sub

End Class
