Option Explicit On
Option Strict On


''' <summary>
''' Detail record: 17 fixed-width fields totalling 400 characters.
''' </summary>
Public Class DirectDebitIBAN_01
    Inherits Record

#Region " Member Variables "

    ''' <summary>
    ''' The trailing numbers are the on-file widths in characters, in the order Serialize writes and
    ''' Deserialize reads them. They must stay in step with intColumnLengths in Deserialize.
    ''' </summary>
    Private mRecType As Byte                    '1
    Private mBranchCode As Integer              '3
    Private mCompanyAccount As String           '27
    Private mContractID As String               '22
    ''' <summary>
    ''' Free-text fields such as this one are stored with their padding spaces after Deserialize, so
    ''' writing them back keeps the same width.
    ''' </summary>
    Private mCustName As String                 '20
    Private mCustSurnameCompanyName As String   '20
    ''' <summary>
    ''' Held in currency units; the file stores 9 digits in cents.
    ''' </summary>
    Private mAmount As Double                   '9   
    ''' <summary>
    ''' Kept as a plain number of up to 8 digits. Serialize fills it with zeros on the left, so 1234
    ''' is written "00001234".
    ''' </summary>
    Private mDebitDate As Long                  '8
    Private mAwardType As String                '1      
    Private mPayRejectionCode As String         '1
    Private mAwardSignDate As Long              '8
    Private mRemittanceInfo As String           '140
    Private mPurpose As String                  '4
    Private mPurposeCategory As String          '4
    Private mUniqueID As String                 '35
    Private mDirectDebitType As String          '4
    ''' <summary>
    ''' The last 93 characters. When this is empty, Serialize writes spaces, which fill the detail
    ''' line out to 400.
    ''' </summary>
    Private mFiller1 As String                  '93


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

    Public Property BranchCode() As Integer

        Get
            Return mBranchCode
        End Get

        Set(ByVal value As Integer)

            mBranchCode = value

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

    Public Property ContractID() As String

        Get
            Return mContractID
        End Get

        Set(ByVal value As String)

            mContractID = value

        End Set

    End Property

    Public Property CustName() As String

        Get
            Return mCustName
        End Get

        Set(ByVal value As String)

            mCustName = value

        End Set

    End Property

    Public Property CustSurnameCompanyName() As String

        Get
            Return mCustSurnameCompanyName
        End Get

        Set(ByVal value As String)

            mCustSurnameCompanyName = value

        End Set

    End Property

    Public Property Amount() As Double

        Get
            Return mAmount
        End Get

        Set(ByVal value As Double)

            mAmount = value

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

    Public Property AwardType() As String

        Get
            Return mAwardType
        End Get

        Set(ByVal value As String)

            mAwardType = value

        End Set

    End Property

    Public Property PayRejectionCode() As String

        Get
            Return mPayRejectionCode
        End Get

        Set(ByVal value As String)

            mPayRejectionCode = value

        End Set

    End Property

    Public Property AwardSignDate() As Long

        Get
            Return mAwardSignDate
        End Get

        Set(ByVal value As Long)

            mAwardSignDate = value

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

    Public Property Purpose() As String

        Get
            Return mPurpose
        End Get

        Set(ByVal value As String)

            mPurpose = value

        End Set

    End Property

    Public Property PurposeCategory() As String

        Get
            Return mPurposeCategory
        End Get

        Set(ByVal value As String)

            mPurposeCategory = value

        End Set

    End Property

    Public Property UniqueID() As String

        Get
            Return mUniqueID
        End Get

        Set(ByVal value As String)

            mUniqueID = value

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

    Public Property Filler1() As String

        Get
            Return mFiller1
        End Get

        Set(ByVal value As String)

            mFiller1 = value

        End Set

    End Property


#End Region

    ''' <summary>
    ''' Same length-only check as the header. Shorter lines pass and are padded by Deserialize.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean

        ' Only text longer than 400 characters fails. Content is not checked here, so non-digit
        ' text in a numeric column still passes and only throws later in Deserialize's
        ' conversions. The error fields are inherited from Record, and a passing check leaves them
        ' unchanged.
        If strRecord.Length > 400 Then

            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "DirectDebitIBAN_01"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True

    End Function


    ''' <summary>
    ''' Builds the line by joining the fields in file order. Each width here must match
    ''' intColumnLengths in Deserialize, or the line will not read back. Every string field must be
    ''' set, because PadRight is called on each one. When every value fits, the result is 402
    ''' characters: 400 of data plus CRLF.
    ''' </summary>
    Public Overrides Function Serialize() As String

        Dim strSerializedRecord As String = String.Empty

        ' A single digit on file. PadLeft(1) adds nothing, so a value of 10 or more writes two
        ' characters and shifts every later field.
        strSerializedRecord &= mRecType.ToString().PadLeft(1, "0"c)
        strSerializedRecord &= mBranchCode.ToString().PadLeft(3, "0"c)
        ' The account is right-padded with spaces, unlike the header account.
        strSerializedRecord &= mCompanyAccount.PadRight(27, " "c)
        ' PadRight never shortens a string. A value longer than 22 characters is written whole and
        ' pushes every later column along. Only the two name fields are cut to width.
        strSerializedRecord &= mContractID.PadRight(22, " "c)
        ' Padding first and then taking Substring(0, 20) always gives exactly 20 characters.
        ' Longer names are cut and shorter ones are filled with spaces.
        strSerializedRecord &= mCustName.PadRight(20, " "c).Substring(0, 20)
        strSerializedRecord &= mCustSurnameCompanyName.PadRight(20, " "c).Substring(0, 20)
        ' Cents, rounded to absorb binary error in the Double product: 123.45 gives 12345, written
        ' "000012345". Nine digits cap the amount at 9,999,999.99. Math.Round rounds halves to
        ' even.
        strSerializedRecord &= Math.Round(mAmount * 100).ToString().PadLeft(9, "0"c)
        ' A zero date is written as "00000000" and reads back as 0, as the sign date does.
        strSerializedRecord &= mDebitDate.ToString().PadLeft(8, "0"c)
        ' These are one-character codes. An empty string becomes a single space.
        strSerializedRecord &= mAwardType.PadRight(1, " "c)
        strSerializedRecord &= mPayRejectionCode.PadRight(1, " "c)
        ' A zero date is written as "00000000" and reads back as 0.
        strSerializedRecord &= mAwardSignDate.ToString().PadLeft(8, "0"c)
        ' The 140-character free text must not exceed its width, because it is not cut here.
        strSerializedRecord &= mRemittanceInfo.PadRight(140, " "c)
        strSerializedRecord &= mPurpose.PadRight(4, " "c)
        strSerializedRecord &= mPurposeCategory.PadRight(4, " "c)
        strSerializedRecord &= mUniqueID.PadRight(35, " "c)
        strSerializedRecord &= mDirectDebitType.PadRight(4, " "c)
        strSerializedRecord &= mFiller1.PadRight(93, " "c)


        ' The CRLF makes the returned text 402 characters. Remove it before handing a line back to
        ' Validate, which rejects anything over 400.
        strSerializedRecord &= vbCrLf

        Return strSerializedRecord

    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)

        Dim lstColumns As New List(Of String)
        Dim intColumnPosition As Integer = 0

        ' The widths are listed in file order and sum to 400. For example, the amount starts at
        ' index 93 (1+3+27+22+20+20) and spans 9 characters.
        Dim intColumnLengths() As Integer = {1, 3, 27, 22, 20, 20, 9, 8, 1, 1, 8, 140, 4, 4, 35, 4, 93}

        ' Short lines are padded to 400 so every Substring stays in range. Characters past 400 are
        ' ignored.
        If strRecord.Length < intColumnLengths.Sum() Then
            strRecord = strRecord.PadRight(intColumnLengths.Sum(), " "c)
        End If

        ' Each column is cut at the running offset, so changing one width moves every field after
        ' it.
        For Each intColumnLength As Integer In intColumnLengths

            lstColumns.Add(strRecord.Substring(intColumnPosition, intColumnLength))
            intColumnPosition += intColumnLength
        Next

        ' An all-blank numeric field reads as 0 because of the "0" prefix. Other non-digit content
        ' throws.
        mRecType = CByte("0" & lstColumns(0))
        mBranchCode = CInt("0" & lstColumns(1))
        ' String columns are stored as read, trailing spaces included.
        mCompanyAccount = lstColumns(2)
        mContractID = lstColumns(3)
        mCustName = lstColumns(4)
        mCustSurnameCompanyName = lstColumns(5)
        ' Cents back to units: "000012345" reads as 123.45.
        mAmount = CDbl("0" & lstColumns(6)) / 100.0
        ' A blank date column reads as 0, matching what Serialize writes for a zero date.
        mDebitDate = CLng("0" & lstColumns(7))
        mAwardType = lstColumns(8)
        mPayRejectionCode = lstColumns(9)
        mAwardSignDate = CLng("0" & lstColumns(10))
        mRemittanceInfo = lstColumns(11)
        mPurpose = lstColumns(12)
        mPurposeCategory = lstColumns(13)
        mUniqueID = lstColumns(14)
        ' Kept untrimmed; GetPain008 compares it untrimmed when grouping batches.
        mDirectDebitType = lstColumns(15)
        ' Whatever the filler held is kept, so Serialize writes it back unchanged.
        mFiller1 = lstColumns(16)



    End Sub

End Class
