''' <summary>
''' Maps one 80-character fixed-width header line to typed fields and back. Deserialize slices the
''' line into fourteen fields using a table of widths, and converts the numeric slices implicitly.
''' Serialize rebuilds the line in the same order and widths: numbers are zero-padded on the left,
''' text is padded with spaces, and the line ends with vbNewLine. Validate only rejects lines longer
''' than 80 characters, and records a record-level error through the inherited error fields. The
''' properties are plain pass-throughs, so a caller can fill the fields one by one and then call
''' Serialize.
''' </summary>
Public Class EVRIVIK_00
    Inherits Record

    Private mRecType As Byte
    Private mGroupIncNum As Integer
    Private mCustomerCode As Long
    Private mPayrollYear As Byte
    Private mTapeNumber As Integer
    Private mContractNumber As Integer
    Private mReason As String
    Private mAbeyanceIndicator As String
    Private mReasonIndicator As Byte
    Private mCurrencyISOCode As String
    Private mServiceCode As String
    Private mAlphanetID As Long
    Private mFiller1 As String
    Private mYear As Integer

    Public Property RecType As Byte
        Get
            Return mRecType
        End Get
        Set(value As Byte)
            mRecType = value
        End Set
    End Property

    Public Property GroupIncNum As Integer
        Get
            Return mGroupIncNum
        End Get
        Set(value As Integer)
            mGroupIncNum = value
        End Set
    End Property

    Public Property CustomerCode As Long
        Get
            Return mCustomerCode
        End Get
        Set(value As Long)
            mCustomerCode = value
        End Set
    End Property

    Public Property PayrollYear As Byte
        Get
            Return mPayrollYear
        End Get
        Set(value As Byte)
            mPayrollYear = value
        End Set
    End Property

    Public Property TapeNumber As Integer
        Get
            Return mTapeNumber
        End Get
        Set(value As Integer)
            mTapeNumber = value
        End Set
    End Property

    Public Property ContractNumber As Integer
        Get
            Return mContractNumber
        End Get
        Set(value As Integer)
            mContractNumber = value
        End Set
    End Property

    Public Property Reason As String
        Get
            Return mReason
        End Get
        Set(value As String)
            mReason = value
        End Set
    End Property

    Public Property AbeyanceIndicator As String
        Get
            Return mAbeyanceIndicator
        End Get
        Set(value As String)
            mAbeyanceIndicator = value
        End Set
    End Property

    Public Property ReasonIndicator As Byte
        Get
            Return mReasonIndicator
        End Get
        Set(value As Byte)
            mReasonIndicator = value
        End Set
    End Property

    Public Property CurrencyISOCode As String
        Get
            Return mCurrencyISOCode
        End Get
        Set(value As String)
            mCurrencyISOCode = value
        End Set
    End Property

    Public Property ServiceCode As String
        Get
            Return mServiceCode
        End Get
        Set(value As String)
            mServiceCode = value
        End Set
    End Property

    Public Property AlphanetID As Long
        Get
            Return mAlphanetID
        End Get
        Set(value As Long)
            mAlphanetID = value
        End Set
    End Property

    Public Property Filler1 As String
        Get
            Return mFiller1
        End Get
        Set(value As String)
            mFiller1 = value
        End Set
    End Property

    Public Property Year As Integer
        Get
            Return mYear
        End Get
        Set(value As Integer)
            mYear = value
        End Set
    End Property


    Public Overrides Function Validate(strRecord As String) As Boolean

        ' Only an overlong line fails. A shorter line passes here and is padded with spaces in
        ' Deserialize, and a line of exactly 80 characters (the sum of the field widths) is
        ' accepted.
        If (strRecord.Length > 80) Then
            ' Prepare Error Report and Exit
            mErrorSeverity = ErrorSeverity.RecordError
            mErrorCode = "EVRIVIK00"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Padding never truncates, so a value longer than its width (for example a 25-character
    ''' Reason) lengthens the line and shifts every later field. The string fields must hold a value
    ''' first, from Deserialize or a setter, because padding is called on them directly and a
    ''' Nothing field would throw.
    ''' </summary>
    Public Overrides Function Serialize() As String
        Dim strEVRIVIK_00 As String = String.Empty

        strEVRIVIK_00 &= mRecType.ToString.PadLeft(1, "0")
        strEVRIVIK_00 &= mGroupIncNum.ToString.PadLeft(3, "0")
        strEVRIVIK_00 &= mCustomerCode.ToString.PadLeft(7, "0")
        strEVRIVIK_00 &= mPayrollYear.ToString.PadLeft(2, "0")
        strEVRIVIK_00 &= mTapeNumber.ToString.PadLeft(3, "0")
        strEVRIVIK_00 &= mContractNumber.ToString.PadLeft(4, "0")
        strEVRIVIK_00 &= mReason.PadRight(20, " ")
        ' An empty indicator becomes a single space, so the one-character slot is kept.
        strEVRIVIK_00 &= mAbeyanceIndicator.PadLeft(1, " ")
        strEVRIVIK_00 &= mReasonIndicator.ToString.PadLeft(1, "0")
        strEVRIVIK_00 &= mCurrencyISOCode.PadRight(3, " ")
        strEVRIVIK_00 &= mServiceCode.PadRight(3, " ")
        strEVRIVIK_00 &= mAlphanetID.ToString.PadLeft(10, "0")
        ' PadLeft puts the spaces in front, so a shorter filler is right-aligned within its 18
        ' characters.
        strEVRIVIK_00 &= mFiller1.PadLeft(18, " ")
        strEVRIVIK_00 &= mYear.ToString.PadLeft(4, "0")
        ' Each record carries its own line break, so serialized records can be written one after
        ' another as separate lines.
        strEVRIVIK_00 &= vbNewLine

        Return strEVRIVIK_00
    End Function

    Public Overrides Sub Deserialize(strRecord As String)
        Dim lstTmp As New List(Of String)
        ' The widths are in field order and add up to 80, the same limit Validate enforces; each
        ' width matches the one used in Serialize.
        Dim len As Integer() = {1, 3, 7, 2, 3, 4, 20, 1, 1, 3, 3, 10, 18, 4}
        ' RecType, GroupIncNum, CustomerCode, PayrollYear, TapeNumber,
        ' ContractNumber, Reason, AbeyanceIndicator , ReasonIndicator, CurrencyISOCode,
        ' ServiceCode, AlphanetID, Filler1, Year

        Dim intPos = 0
        ' A short line is padded with spaces so every Substring below stays inside the string;
        ' characters past position 80 are never read.
        If strRecord.Length < len.Sum Then strRecord = strRecord.PadRight(len.Sum, " ")

        For Each i In len
            lstTmp.Add(strRecord.Substring(intPos, i))
            intPos += i
        Next

        ' The "0" prefix puts a digit in front of the slice before the implicit conversion, so
        ' "042" becomes "0042" and yields 42. A one- or two-digit slice always fits its Byte
        ' field.
        mRecType = "0" & lstTmp(0)
        mGroupIncNum = "0" & lstTmp(1)
        mCustomerCode = "0" & lstTmp(2)
        mPayrollYear = "0" & lstTmp(3)
        mTapeNumber = "0" & lstTmp(4)
        mContractNumber = "0" & lstTmp(5)
        mReason = lstTmp(6)
        mAbeyanceIndicator = lstTmp(7)
        mReasonIndicator = "0" & lstTmp(8)
        mCurrencyISOCode = lstTmp(9)
        mServiceCode = lstTmp(10)
        ' Trim drops the spaces around the ten-character slice so the prefix sits directly against
        ' the digits; for example, " 12345678 " converts to 12345678.
        mAlphanetID = "0" & lstTmp(11).Trim
        mFiller1 = lstTmp(12)
        mYear = "0" & lstTmp(13)

    End Sub

End Class
