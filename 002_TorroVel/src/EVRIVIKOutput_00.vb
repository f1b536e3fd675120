''' <summary>
''' Maps one 146-character header row to fifteen typed fields and back. Deserialize pads a short row
''' with spaces, cuts it by the width table and converts the numeric slots. Serialize rebuilds the
''' row from the same widths, zero-padding numbers and space-padding text, and ends it with vbCrLf.
''' Validate checks only the upper length limit and, on failure, leaves a record-level code and
''' message in the inherited error fields. Text slots are stored untrimmed, so they keep the spaces
''' read from the file.
''' </summary>
Public Class EVRIVIKOutput_00
    Inherits Record

#Region " Private Variables "

    ''' <summary>
    ''' Written as one digit in column 1; ProcessFile only sends rows starting with "0" here.
    ''' </summary>
    Private mRecType As Byte
    ''' <summary>
    ''' Three-digit slot; PadLeft never truncates, so a value above 999 makes the written row longer
    ''' and shifts every later field.
    ''' </summary>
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
    ''' <summary>
    ''' Eighteen characters, written back with PadLeft, so a value shorter than that ends up
    ''' right-aligned.
    ''' </summary>
    Private mFiller1 As String
    Private mYear As Integer
    Private mFiller2 As String

#End Region

#Region " Public Properties "

    Public Property RecType() As Byte
        Get
            Return mRecType
        End Get
        Set(ByVal value As Byte)
            mRecType = value
        End Set
    End Property
    Public Property GroupIncNum() As Integer
        Get
            Return mGroupIncNum
        End Get
        Set(ByVal value As Integer)
            mGroupIncNum = value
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
    Public Property PayrollYear() As Byte
        Get
            Return mPayrollYear
        End Get
        Set(ByVal value As Byte)
            mPayrollYear = value
        End Set
    End Property
    Public Property TapeNumber() As Integer
        Get
            Return mTapeNumber
        End Get
        Set(ByVal value As Integer)
            mTapeNumber = value
        End Set
    End Property
    Public Property ContractNumber() As Integer
        Get
            Return mContractNumber
        End Get
        Set(ByVal value As Integer)
            mContractNumber = value
        End Set
    End Property
    Public Property Reason() As String
        Get
            Return mReason
        End Get
        Set(ByVal value As String)
            mReason = value
        End Set
    End Property
    Public Property AbeyanceIndicator() As String
        Get
            Return mAbeyanceIndicator
        End Get
        Set(ByVal value As String)
            mAbeyanceIndicator = value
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
    Public Property CurrencyISOCode() As String
        Get
            Return mCurrencyISOCode
        End Get
        Set(ByVal value As String)
            mCurrencyISOCode = value
        End Set
    End Property
    Public Property ServiceCode() As String
        Get
            Return mServiceCode
        End Get
        Set(ByVal value As String)
            mServiceCode = value
        End Set
    End Property
    Public Property AlphanetID() As Long
        Get
            Return mAlphanetID
        End Get
        Set(ByVal value As Long)
            mAlphanetID = value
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
    Public Property Year() As Integer
        Get
            Return mYear
        End Get
        Set(ByVal value As Integer)
            mYear = value
        End Set
    End Property
    Public Property Filler2() As String
        Get
            Return mFiller2
        End Get
        Set(ByVal value As String)
            mFiller2 = value
        End Set
    End Property

#End Region

#Region " Public Methods "

    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        ' Only rows longer than 146 characters fail; a shorter row passes because Deserialize pads
        ' it. A 147-character row fails, a 100-character row passes.
        If strRecord.Length > 146 Then
            Me.mErrorSeverity = ErrorSeverity.RecordError
            Me.mErrorCode = "EVRIVIKOutput00"
            Me.mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Function Serialize() As String

        Dim strResult As String = String.Empty

        ' Each slot is padded to its width in the same order as the Deserialize table, so the
        ' result is 146 characters plus the line break when every value fits its slot.
        strResult &= Me.mRecType.ToString.PadLeft(1, "0"c)
        strResult &= Me.mGroupIncNum.ToString.PadLeft(3, "0"c)
        strResult &= Me.mCustomerCode.ToString.PadLeft(7, "0"c)
        strResult &= Me.mPayrollYear.ToString.PadLeft(2, "0"c)
        strResult &= Me.mTapeNumber.ToString.PadLeft(3, "0"c)
        strResult &= Me.mContractNumber.ToString.PadLeft(4, "0"c)
        ' Reason is left-aligned with trailing spaces, while AbeyanceIndicator, Filler1 and
        ' Filler2 use PadLeft and are right-aligned.
        strResult &= Me.mReason.PadRight(20, " "c)
        strResult &= Me.mAbeyanceIndicator.PadLeft(1, " "c)
        strResult &= Me.mReasonIndicator.ToString.PadLeft(1, "0"c)
        strResult &= Me.mCurrencyISOCode.PadRight(3, " "c)
        strResult &= Me.mServiceCode.PadRight(3, " "c)
        ' AlphanetID takes ten digits, so 12345 is written as "0000012345".
        strResult &= Me.mAlphanetID.ToString.PadLeft(10, "0"c)
        strResult &= Me.mFiller1.PadLeft(18, " "c)
        strResult &= Me.mYear.ToString.PadLeft(4, "0"c)
        strResult &= Me.mFiller2.PadLeft(66, " "c)

        ' The line break travels with the record text, so a serialized row whose values all fit is
        ' 148 characters including CrLf.
        strResult &= vbCrLf

        Return strResult

    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)

        Dim lstFields As New List(Of String)
        Dim intIndex As Integer = 0

        ' Widths in column order; they sum to 146 and must stay in step with the pads in
        ' Serialize.
        Dim intFields() As Integer = New Integer() {1, 3, 7, 2, 3, 4, 20, 1, 1, 3, 3, 10, 18, 4, 66}
        ' Padding keeps Substring inside the string: a 100-character row gets 46 spaces, so
        ' Filler2 reads its 20 real characters followed by 46 blanks. Characters beyond 146 are
        ' ignored here.
        If strRecord.Length < intFields.Sum Then
            strRecord = strRecord.PadRight(intFields.Sum, " "c)
        End If
        For Each intLength As Integer In intFields
            lstFields.Add(strRecord.Substring(intIndex, intLength))
            intIndex += intLength
        Next

        ' Numeric slots take a "0" prefix, so an all-blank slot reads as 0. For example, "007"
        ' becomes 7, and PadLeft writes it back as "007". RecType, PayrollYear and ReasonIndicator hold at
        ' most two digits, so they fit a Byte.
        mRecType = "0" & lstFields(0)
        mGroupIncNum = "0" & lstFields(1)
        mCustomerCode = "0" & lstFields(2)
        mPayrollYear = "0" & lstFields(3)
        mTapeNumber = "0" & lstFields(4)
        mContractNumber = "0" & lstFields(5)
        ' Text slots keep their spaces, so a 20-character Reason comes back unchanged through
        ' PadRight(20).
        mReason = lstFields(6)
        mAbeyanceIndicator = lstFields(7)
        mReasonIndicator = "0" & lstFields(8)
        mCurrencyISOCode = lstFields(9)
        mServiceCode = lstFields(10)
        mAlphanetID = "0" & lstFields(11)
        mFiller1 = lstFields(12)
        mYear = "0" & lstFields(13)
        mFiller2 = lstFields(14)

    End Sub

#End Region

End Class
