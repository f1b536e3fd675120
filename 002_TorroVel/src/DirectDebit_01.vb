''' <summary>
''' Detail record, one per collection: fields of width 1, 3, 15, 22, 20, 20, 9, 8, 1 and 1,
''' totalling 100.
''' </summary>
Public Class DirectDebit_01 : Inherits Record

    Private mRecType As Byte
    Public Property RecType As Byte
        Get
            Return mRecType
        End Get
        Set(value As Byte)
            mRecType = value
        End Set
    End Property
    Private mBranchCode As Integer
    Public Property BranchCode As Integer
        Get
            Return mBranchCode
        End Get
        Set(value As Integer)
            mBranchCode = value
        End Set
    End Property
    Private mCompanyAccount As String
    Public Property CompanyAccount As String
        Get
            Return mCompanyAccount
        End Get
        Set(value As String)
            mCompanyAccount = value
        End Set
    End Property
    Private mContractID As String
    Public Property ContractID As String
        Get
            Return mContractID
        End Get
        Set(value As String)
            mContractID = value
        End Set
    End Property
    Private mCustName As String
    Public Property CustName As String
        Get
            Return mCustName
        End Get
        Set(value As String)
            mCustName = value
        End Set
    End Property
    Private mCustSurnameCompanyName As String
    Public Property CustSurnameCompanyName As String
        Get
            Return mCustSurnameCompanyName
        End Get
        Set(value As String)
            mCustSurnameCompanyName = value
        End Set
    End Property
    Private mAmount As Double
    Public Property Amount As Double
        Get
            Return mAmount
        End Get
        Set(value As Double)
            mAmount = value
        End Set
    End Property
    Private mDebitDate As Long
    Public Property DebitDate As Long
        Get
            Return mDebitDate
        End Get
        Set(value As Long)
            mDebitDate = value
        End Set
    End Property
    Private mAwardType As String
    Public Property AwardType As String
        Get
            Return mAwardType
        End Get
        Set(value As String)
            mAwardType = value
        End Set
    End Property
    Private mPayRejectionCode As String
    Public Property PayRejectionCode As String
        Get
            Return mPayRejectionCode
        End Get
        Set(value As String)
            mPayRejectionCode = value
        End Set
    End Property


    ''' <summary>
    ''' Validate reads only the length of strRecord; the account it checks comes from the fields, so
    ''' it must run after Deserialize. A zeroed account still returns True, leaving the warning in
    ''' the base-class error fields for the caller to read.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        ' Only a record longer than 100 characters fails; Deserialize has already padded a shorter
        ' one.
        If strRecord.Length > 100 Then
            MyBase.mErrorSeverity = ErrorSeverity.Warning
            MyBase.mErrorCode = "DirectDebit_01"
            MyBase.mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        ' As in the header, an invalid account is replaced with 15 zeros and the record is kept
        ' with a warning.
        If Not Utils.Validation.ValidateLocalAccount(mCompanyAccount) Then
            MyBase.mErrorSeverity = ErrorSeverity.Warning
            MyBase.mErrorCode = "DirectDebit_01"
            MyBase.mErrorDescription = "Η εγγραφή μετατράπηκε με μηδενισμό του λογαριασμού, διότι ο λογαριασμός '" & Me.mCompanyAccount & "' δεν είναι έγκυρος."
            Me.mCompanyAccount = StrDup(15, "0")
        End If

        Return True

    End Function
    ''' <summary>
    ''' Builds one fixed-width line from the fields. PadLeft and PadRight only add characters, so a
    ''' value already wider than its field is written in full.
    ''' </summary>
    Public Overrides Function Serialize() As String
        Dim strOutput As String = String.Empty

        ' Numeric fields are zero-filled on the left and text fields space-filled on the right,
        ' matching how Deserialize reads them.
        strOutput += mRecType.ToString.PadLeft(1, "0")
        strOutput += mBranchCode.ToString.PadLeft(3, "0")
        ' A zeroed account from Validate is already 15 characters long and passes through
        ' unchanged.
        strOutput += mCompanyAccount.PadLeft(15, "0")
        strOutput += mContractID.PadRight(22, " ")
        strOutput += mCustName.PadRight(20, " ")
        strOutput += mCustSurnameCompanyName.PadRight(20, " ")
        ' The amount is written back in cents: 123.45 becomes 12345, padded to 000012345.
        strOutput += Math.Round(mAmount * 100).ToString("0").PadLeft(9, "0")
        ' The date was read as a number, so leading zeros dropped then are restored here: 1234 is
        ' written as 00001234.
        strOutput += mDebitDate.ToString.PadLeft(8, "0")
        strOutput += mAwardType.PadRight(1, " ")
        strOutput += mPayRejectionCode.PadRight(1, " ")
        ' Each line ends with CRLF, so a record of full-width fields is 102 characters long.
        strOutput += vbCrLf

        Return strOutput

    End Function
    ''' <summary>
    ''' Cuts the record into ten consecutive fields of the widths below and converts the numeric
    ''' ones.
    ''' </summary>
    Public Overrides Sub Deserialize(ByVal strRecord As String)
        'Parse fields into a temporary parse array
        Dim strParse As New List(Of String)

        Dim intStartIndex As Integer = 0
        Dim intFieldIndex As Integer
        Dim intFieldLength() As Integer = {1, 3, 15, 22, 20, 20, 9, 8, 1, 1}

        ' The widths sum to 100. A 90-character record gains 10 spaces, so its last fields read as
        ' blanks rather than overrunning the string.
        If strRecord.Length < intFieldLength.Sum Then strRecord = strRecord.PadRight(intFieldLength.Sum, " ")

        ' Each field starts where the previous one ended, so the start offsets are 0, 1, 4, 19,
        ' 41, 61, 81, 90, 98 and 99.
        For Each fld In intFieldLength
            intFieldIndex = fld
            strParse.Add(strRecord.Substring(intStartIndex, intFieldIndex))
            intStartIndex += intFieldIndex
        Next

        ' The leading "0" makes a field of spaces, as padding produces, convert to zero.
        mRecType = CType("0" & strParse(0), Byte)
        mBranchCode = CType("0" & strParse(1), Integer)
        ' Kept as read, 15 characters including any padding; Validate checks this value and may
        ' zero it.
        mCompanyAccount = strParse(2)
        ' Text fields keep their trailing spaces, so Serialize writes them back at the same width.
        mContractID = strParse(3)
        mCustName = strParse(4)
        mCustSurnameCompanyName = strParse(5)
        ' The field holds cents, so 000012345 reads as 123.45. Nine digits allow at most
        ' 9,999,999.99.
        mAmount = CType("0" & strParse(6), Double) / 100
        ' The eight-character date is held as a number, so its leading zeros are lost until
        ' Serialize pads it again.
        mDebitDate = CType("0" & strParse(7), Long)
        ' These two single-character codes are kept as strings and may be a space when the record
        ' was short.
        mAwardType = strParse(8)
        mPayRejectionCode = strParse(9)

    End Sub
End Class
