''' <summary>
''' Maps the three 100-character fixed-width record kinds of an award recall file to typed
''' properties and back: a header whose first character is 0, detail lines starting with 1, and a
''' trailer starting with 2. Deserialize cuts a line into fields using a width table. Validate then
''' checks the raw line length and the account that Deserialize already parsed, so Deserialize must
''' run first. Serialize rebuilds the line by padding each field to the same widths. Failures are
''' recorded in the inherited error fields rather than thrown.
''' </summary>
Public Class AwardRecall_00
    Inherits Record

    Private mRecType As Byte
    Public Property RecType() As Byte
        Get
            Return mRecType
        End Get
        Set(ByVal Value As Byte)
            mRecType = Value
        End Set
    End Property

    ''' <summary>
    ''' TapeNum is written as seven zero-padded digits, so 42 becomes "0000042".
    ''' </summary>
    Private mTapeNum As Long
    Public Property TapeNum() As Long
        Get
            Return mTapeNum
        End Get
        Set(ByVal Value As Long)
            mTapeNum = Value
        End Set
    End Property

    Private mCreationDate As Long
    Public Property CreationDate() As Long
        Get
            Return mCreationDate
        End Get
        Set(ByVal Value As Long)
            mCreationDate = Value
        End Set
    End Property

    Private mBankCode As Byte
    Public Property BankCode() As Byte
        Get
            Return mBankCode
        End Get
        Set(ByVal Value As Byte)
            mBankCode = Value
        End Set
    End Property


    Private mBankName As String
    Public Property BankName() As String
        Get
            Return mBankName
        End Get
        Set(ByVal Value As String)
            mBankName = Value
        End Set
    End Property

    ''' <summary>
    ''' Validate replaces this value with fifteen zeros when Utils.Validation.ValidateLocalAccount
    ''' rejects it. Serialize left-pads a shorter value with zeros.
    ''' </summary>
    Private mCompanyAccount As String
    Public Property CompanyAccount() As String
        Get
            Return mCompanyAccount
        End Get
        Set(ByVal Value As String)
            mCompanyAccount = Value
        End Set
    End Property

    Private mFiller As String
    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(ByVal Value As String)
            mFiller = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns False only for a line longer than 100 characters, which it marks as a record error.
    ''' An invalid account is only a warning: the account is replaced in place and the method still
    ''' returns True.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        ' 
        ' Validate record length
        '
        If strRecord.Length > 100 Then
            '
            ' Set error and exit
            '
            mErrorSeverity = ErrorSeverity.RecordError
            mErrorCode = "AwardRecall_00"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        '
        ' Validate company account
        ' 
        If Not Utils.Validation.ValidateLocalAccount(mCompanyAccount) Then
            '
            ' Set error and exit
            '
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "AwardRecall_00"
            mErrorDescription = "Η εγγραφή μετατράπηκε με μηδενισμό του λογαριασμού, διότι ο λογαριασμός '" + mCompanyAccount + "' δεν είναι έγκυρος."

            ' Fifteen zeros match the account width, so the serialized line keeps its
            ' 100-character layout.
            mCompanyAccount = New String("0"c, 15)
        End If

        Return True
    End Function
    ''' <summary>
    ''' The widths 1, 7, 8, 2, 20, 15 and 47 add up to 100, and CR LF follows. PadLeft and PadRight
    ''' only lengthen a value, so each value must already fit its width or every later field shifts
    ''' right.
    ''' </summary>
    Public Overrides Function Serialize() As String
        Dim strRecord As String = String.Empty

        strRecord += mRecType.ToString.PadLeft(1, "0"c)
        strRecord += mTapeNum.ToString.PadLeft(7, "0"c)
        strRecord += mCreationDate.ToString.PadLeft(8, "0"c)
        strRecord += mBankCode.ToString.PadLeft(2, "0"c)
        strRecord += mBankName.PadRight(20, " ")
        ' The account is right-aligned with zeros, so "123" becomes twelve zeros followed by 123.
        strRecord += mCompanyAccount.PadLeft(15, "0"c)
        strRecord += mFiller.ToString.PadRight(47, " ")
        strRecord += vbCrLf

        Return strRecord
    End Function
    ''' <summary>
    ''' A line shorter than the 100-character total is padded with spaces so that every Substring
    ''' stays in range. Characters past position 100 are ignored here; Validate rejects such a line.
    ''' </summary>
    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim tmpArray As New List(Of String)
        Dim fields() As Integer = {1, 7, 8, 2, 20, 15, 47}
        Dim startPos As Integer = 0

        If strRecord.Length < fields.Sum Then
            strRecord = strRecord.PadRight(fields.Sum, " "c)
        End If
        For Each length In fields
            ' Because startPos accumulates the widths, the fields begin at offsets 0, 1, 8, 16,
            ' 18, 38 and 53.
            tmpArray.Add(strRecord.Substring(startPos, length))
            startPos += length
        Next

        ' The leading "0" does not change the number under the implicit conversion: "0" +
        ' "0000042" gives 42.
        mRecType = "0" + tmpArray(0)
        mTapeNum = "0" + tmpArray(1)
        mCreationDate = "0" + tmpArray(2)
        mBankCode = "0" + tmpArray(3)
        ' Text fields keep their trailing spaces, so a re-serialized line has the same widths.
        mBankName = tmpArray(4)
        mCompanyAccount = tmpArray(5)
        mFiller = tmpArray(6)
    End Sub

End Class
''' <summary>
''' Detail record for one contract. Its 100 characters split as 1, 3, 15, 22, 20, 20, 8, 1 and 10,
''' and its Serialize ends without a line break.
''' </summary>
Public Class AwardRecall_01
    Inherits Record

    Private mRecType As Byte
    Public Property RecType() As Byte
        Get
            Return mRecType
        End Get
        Set(ByVal Value As Byte)
            mRecType = Value
        End Set
    End Property

    Private mBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            Return mBranchCode
        End Get
        Set(ByVal Value As Integer)
            mBranchCode = Value
        End Set
    End Property

    Private mCompanyAccount As String
    Public Property CompanyAccount() As String
        Get
            Return mCompanyAccount
        End Get
        Set(ByVal Value As String)
            mCompanyAccount = Value
        End Set
    End Property

    Private mContractID As String
    Public Property ContractID() As String
        Get
            Return mContractID
        End Get
        Set(ByVal Value As String)
            mContractID = Value
        End Set
    End Property

    Private mCustName As String
    Public Property CustName() As String
        Get
            Return mCustName
        End Get
        Set(ByVal Value As String)
            mCustName = Value
        End Set
    End Property

    Private mCustSurnameCompanyName As String
    Public Property CustSurnameCompanyName() As String
        Get
            Return mCustSurnameCompanyName
        End Get
        Set(ByVal Value As String)
            mCustSurnameCompanyName = Value
        End Set
    End Property

    Private mAwardRecallDate As Long
    Public Property AwardRecallDate() As Long
        Get
            Return mAwardRecallDate
        End Get
        Set(ByVal Value As Long)
            mAwardRecallDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The flag is written as a single digit. The Alpha002 conversion sets it to 1 or 2, and it
    ''' stays 0 for other transaction codes.
    ''' </summary>
    Private mAwardRecallFlag As Byte
    Public Property AwardRecallFlag() As Byte
        Get
            Return mAwardRecallFlag
        End Get
        Set(ByVal Value As Byte)
            mAwardRecallFlag = Value
        End Set
    End Property

    Private mFiller As String
    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(ByVal Value As String)
            mFiller = Value
        End Set
    End Property

    ''' <summary>
    ''' Same checks as the header, except that an over-long line is reported with Warning severity;
    ''' the method still returns False, so the caller treats the record as failed.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        ' 
        ' Validate record length
        '
        If strRecord.Length > 100 Then
            '
            ' Set error and exit
            '
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "AwardRecall_01"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        '
        ' Validate company account
        ' 
        If Not Utils.Validation.ValidateLocalAccount(mCompanyAccount) Then
            '
            ' Set error and exit
            '
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "AwardRecall_01"
            mErrorDescription = "Η εγγραφή μετατράπηκε με μηδενισμό του λογαριασμού, διότι ο λογαριασμός '" + mCompanyAccount + "' δεν είναι έγκυρος."

            mCompanyAccount = New String("0"c, 15)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns exactly 100 characters when every value fits its width. Filler is left-padded with
    ''' spaces, so a shorter filler ends up right-aligned.
    ''' </summary>
    Public Overrides Function Serialize() As String
        Dim strRecord As String = String.Empty

        strRecord += mRecType.ToString.PadLeft(1, "0"c)
        strRecord += mBranchCode.ToString.PadLeft(3, "0"c)
        strRecord += mCompanyAccount.PadLeft(15, "0"c)
        strRecord += mContractID.PadRight(22, " ")
        strRecord += mCustName.PadRight(20, " ")
        strRecord += mCustSurnameCompanyName.PadRight(20, " ")
        strRecord += mAwardRecallDate.ToString.PadLeft(8, "0"c)
        strRecord += mAwardRecallFlag.ToString.PadLeft(1, "0"c)
        strRecord += mFiller.PadLeft(10, " "c)

        Return strRecord
    End Function
    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim tmpArray As New List(Of String)
        ' The offsets are 0, 1, 4, 19, 41, 61, 81, 89 and 90, and the last field ends at 100.
        Dim fields() As Integer = {1, 3, 15, 22, 20, 20, 8, 1, 10}
        Dim startPos As Integer = 0

        If strRecord.Length < fields.Sum Then
            strRecord = strRecord.PadRight(fields.Sum, " "c)
        End If
        For Each length In fields
            tmpArray.Add(strRecord.Substring(startPos, length))
            startPos += length
        Next

        mRecType = "0" + tmpArray(0)
        mBranchCode = "0" + tmpArray(1)
        mCompanyAccount = tmpArray(2)
        mContractID = tmpArray(3)
        mCustName = tmpArray(4)
        mCustSurnameCompanyName = tmpArray(5)
        ' The date is held as a number, and Serialize pads it back to eight digits.
        mAwardRecallDate = "0" + tmpArray(6)
        mAwardRecallFlag = "0" + tmpArray(7)
        mFiller = tmpArray(8)

    End Sub

End Class
''' <summary>
''' Trailer that holds the record count in five digits (37 is written "00037"), followed by 94
''' filler spaces to reach 100 characters.
''' </summary>
Public Class AwardRecall_02
    Inherits Record

    Private mRecType As Byte
    Public Property RecType() As Byte
        Get
            Return mRecType
        End Get
        Set(ByVal Value As Byte)
            mRecType = Value
        End Set
    End Property

    Private mTotalRecords As Long
    Public Property TotalRecords() As Long
        Get
            Return mTotalRecords
        End Get
        Set(ByVal Value As Long)
            mTotalRecords = Value
        End Set
    End Property

    Private mFiller As String
    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(ByVal Value As String)
            mFiller = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the length is checked. The count is not compared with the number of detail lines.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        ' 
        ' Validate record length
        '
        If strRecord.Length > 100 Then
            '
            ' Set error and exit
            '
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "AwardRecall_02"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If


        Return True
    End Function
    Public Overrides Function Serialize() As String
        Dim strRecord As String = String.Empty

        strRecord += mRecType.ToString.PadLeft(1, "0"c)
        strRecord += mTotalRecords.ToString.PadLeft(5, "0"c)
        strRecord += mFiller.PadRight(94, " ")
        strRecord += vbCrLf

        Return strRecord
    End Function
    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim tmpArray As New List(Of String)
        ' The offsets are 0, 1 and 6, so the count occupies characters 2 to 6.
        Dim fields() As Integer = {1, 5, 94}
        Dim startPos As Integer = 0

        If strRecord.Length < fields.Sum Then
            strRecord = strRecord.PadRight(fields.Sum, " "c)
        End If
        For Each length In fields
            tmpArray.Add(strRecord.Substring(startPos, length))
            startPos += length
        Next

        mRecType = "0" + tmpArray(0)
        mTotalRecords = "0" + tmpArray(1)
        mFiller = tmpArray(2)

    End Sub

End Class
