''' <summary>
''' Holds one detail line of the IBAN result file and converts it to and from 313-character
''' fixed-width text. It shares the header's leading record type and group number, and places its
''' 27-character account at offset 80 as the header does. Deserialize slices a line into fourteen
''' fields using its Sizes array, and Serialize rebuilds the line from the properties in the same
''' order and widths, so the Sizes array and the pad widths in Serialize must be changed together.
''' Only Validate reports overlong input, since Deserialize simply reads the first 313 characters.
''' Amounts travel as whole cents in both directions.
''' </summary>
Public Class EVRIVIKOutputIBAN_02
    Inherits Record
    Private mRecType As Byte
    Private mGroupIncNum As Integer
    ''' <summary>
    ''' RecordIncNum is written as five digits, so values up to 99999 keep the line at its width.
    ''' </summary>
    Private mRecordIncNum As Long
    Private mFiller1 As String
    Private mCreditAmount As Double
    Private mReasonIndicator As Byte
    Private mFiller2 As String
    Private mReason As String
    Private mFiller3 As String
    Private mCreditAccount As String
    Private mRemittanceInfo As String
    Private mRejectionCode As Integer
    Private mRejectionDescription As String
    Private mTransactionAmount As Double
    Property RecType() As Byte
        Get
            Return mRecType
        End Get
        Set(ByVal Value As Byte)
            mRecType = Value
        End Set
    End Property
    Property GroupIncNum() As Integer
        Get
            Return mGroupIncNum
        End Get
        Set(ByVal Value As Integer)
            mGroupIncNum = Value
        End Set
    End Property
    Property RecordIncNum() As Long
        Get
            Return mRecordIncNum
        End Get
        Set(ByVal Value As Long)
            mRecordIncNum = Value
        End Set
    End Property
    Property Filler1() As String
        Get
            Return mFiller1
        End Get
        Set(ByVal Value As String)
            mFiller1 = Value
        End Set
    End Property
    Property CreditAmount() As Double
        Get
            Return mCreditAmount
        End Get
        Set(ByVal Value As Double)
            mCreditAmount = Value
        End Set
    End Property
    Property ReasonIndicator() As Byte
        Get
            Return mReasonIndicator
        End Get
        Set(ByVal Value As Byte)
            mReasonIndicator = Value
        End Set
    End Property
    Property Filler2() As String
        Get
            Return mFiller2
        End Get
        Set(ByVal Value As String)
            mFiller2 = Value
        End Set
    End Property
    Property Reason() As String
        Get
            Return mReason
        End Get
        Set(ByVal Value As String)
            mReason = Value
        End Set
    End Property
    Property Filler3() As String
        Get
            Return mFiller3
        End Get
        Set(ByVal Value As String)
            mFiller3 = Value
        End Set
    End Property
    Property CreditAccount() As String
        Get
            Return mCreditAccount
        End Get
        Set(ByVal Value As String)
            mCreditAccount = Value
        End Set
    End Property
    Property RemittanceInfo() As String
        Get
            Return mRemittanceInfo
        End Get
        Set(ByVal Value As String)
            mRemittanceInfo = Value
        End Set
    End Property
    Property RejectionCode() As Integer
        Get
            Return mRejectionCode
        End Get
        Set(ByVal Value As Integer)
            mRejectionCode = Value
        End Set
    End Property
    Property RejectionDescription() As String
        Get
            Return mRejectionDescription
        End Get
        Set(ByVal Value As String)
            mRejectionDescription = Value
        End Set
    End Property
    Property TransactionAmount() As Double
        Get
            Return mTransactionAmount
        End Get
        Set(ByVal Value As Double)
            mTransactionAmount = Value
        End Set
    End Property
    ''' <summary>
    ''' The length rule matches the header's, with code EVRIVIKOutputIBAN02: more than 313
    ''' characters gives a Warning and False, and anything shorter is accepted.
    ''' </summary>
    Public Overrides Function Validate(strRecord As String) As Boolean
        'put here your record specific validations
        If strRecord.Length > 313 Then
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "EVRIVIKOutputIBAN02"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        Else
            Return True
        End If
    End Function
    Public Overrides Function Serialize() As String
        Dim strRecord As String = String.Empty
        strRecord &= mRecType.ToString.PadLeft(1, "0"c)
        strRecord &= mGroupIncNum.ToString.PadLeft(3, "0"c)
        strRecord &= mRecordIncNum.ToString.PadLeft(5, "0"c)
        strRecord &= mFiller1.ToString.PadLeft(15, " "c)
        ' CreditAmount uses a 10-digit cent field, narrower than the 13 digits of
        ' TransactionAmount. For example, 45.5 becomes 4550 and is written 0000004550.
        strRecord &= Math.Round(mCreditAmount * 100).ToString("0").PadLeft(10, "0"c)
        ' ReasonIndicator must stay within 0 to 9 to fit its one-digit field, and Filler2 must be
        ' at most one character.
        strRecord &= mReasonIndicator.ToString.PadLeft(1, "0"c)
        strRecord &= mFiller2.ToString.PadLeft(1, " "c)
        ' The free-text fields Reason, CreditAccount, RemittanceInfo and RejectionDescription are
        ' left-aligned with trailing spaces, while the fillers are right-aligned.
        strRecord &= mReason.PadRight(20, " "c)
        strRecord &= mFiller3.ToString.PadLeft(24, " "c)
        strRecord &= mCreditAccount.PadRight(27, " "c)
        strRecord &= mRemittanceInfo.PadRight(140, " "c)
        ' RejectionCode is zero-padded to three digits, so 7 is written as 007.
        strRecord &= mRejectionCode.ToString.PadLeft(3, "0"c)
        strRecord &= mRejectionDescription.PadRight(50, " "c)
        strRecord &= Math.Round(mTransactionAmount * 100).ToString("0").PadLeft(13, "0"c)
        ' When every value fits, the result is the 313-character record plus vbNewLine.
        strRecord &= vbNewLine
        Return strRecord
    End Function
    Public Overrides Sub Deserialize(strRecord As String)
        Dim LS As New List(Of String)
        Dim Sizes As Integer() = {1, 3, 5, 15, 10, 1, 1, 20, 24, 27, 140, 3, 50, 13}
        Dim lStartPos As Integer = 0
        ' Short lines are space-padded to 313 characters so the Substring calls cannot run past
        ' the end.
        If strRecord.Length < Sizes.Sum Then strRecord = strRecord.PadRight(Sizes.Sum, " "c)
        For Each iLen As Integer In Sizes
            LS.Add(strRecord.Substring(lStartPos, iLen))
            lStartPos += iLen
        Next
        ' Slices are assigned through implicit conversion, and the string fields keep their
        ' padding spaces. A Deserialize followed by Serialize therefore reproduces every field at
        ' its original width.
        mRecType = LS(0)
        mGroupIncNum = LS(1)
        mRecordIncNum = LS(2)
        mFiller1 = LS(3)
        ' Both money fields are divided by 100: a CreditAmount slice of 0000004550 gives 45.5, and
        ' the 13-digit TransactionAmount slice is read the same way.
        mCreditAmount = LS(4) / 100
        mReasonIndicator = LS(5)
        mFiller2 = LS(6)
        mReason = LS(7)
        mFiller3 = LS(8)
        mCreditAccount = LS(9)
        mRemittanceInfo = LS(10)
        mRejectionCode = LS(11)
        mRejectionDescription = LS(12)
        mTransactionAmount = LS(13) / 100
    End Sub
End Class
