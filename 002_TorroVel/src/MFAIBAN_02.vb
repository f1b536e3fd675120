''' <summary>
''' Maps one 247-character credit row of eleven fields to typed properties and back. Deserialize
''' pads and trims the slots and reads the 10-digit amount as hundredths. Serialize multiplies the
''' amount by 100, rounds it and zero-pads it, so amounts travel as whole hundredths in the file.
''' Validate rejects only rows longer than 247 characters and marks that as a Warning, not a record
''' error.
''' </summary>
Public Class MFAIBAN_02
    Inherits Record

#Region " Private Variables "

    Private mRecType As Byte
    Private mGroupIncNum As Integer
    Private mRecordIncNum As Long
    Private mFiller1 As String
    ''' <summary>
    ''' Held in whole units; the file slot holds the value times 100 with no decimal point.
    ''' </summary>
    Private mCreditAmount As Double
    Private mReasonIndicator As Byte
    Private mFiller2 As String
    Private mReason As String
    Private mFiller3 As String
    Private mCreditAccount As String
    Private mRemittanceInfo As String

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
    Public Property RecordIncNum() As Long
        Get
            Return mRecordIncNum
        End Get
        Set(ByVal value As Long)
            mRecordIncNum = value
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
    Public Property CreditAmount() As Double
        Get
            Return mCreditAmount
        End Get
        Set(ByVal value As Double)
            mCreditAmount = value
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
    Public Property Filler2() As String
        Get
            Return mFiller2
        End Get
        Set(ByVal value As String)
            mFiller2 = value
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
    Public Property Filler3() As String
        Get
            Return mFiller3
        End Get
        Set(ByVal value As String)
            mFiller3 = value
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
    Public Property RemittanceInfo() As String
        Get
            Return mRemittanceInfo
        End Get
        Set(ByVal value As String)
            mRemittanceInfo = value
        End Set
    End Property

#End Region

#Region " Public Methods "

    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        ' Severity here is Warning, whereas the header classes use RecordError for the same length
        ' check.
        If strRecord.Length > 247 Then
            Me.mErrorSeverity = ErrorSeverity.Warning
            Me.mErrorCode = "MFAIBAN02"
            Me.mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Function Serialize() As String

        Dim strResult As String = String.Empty

        strResult &= Me.mRecType.ToString.PadLeft(1, "0"c)
        strResult &= Me.mGroupIncNum.ToString.PadLeft(3, "0"c)
        strResult &= Me.mRecordIncNum.ToString.PadLeft(5, "0"c)
        strResult &= Me.mFiller1.ToString.PadLeft(15, " "c)
        ' Math.Round on a Double rounds halves to even: 12.34 gives 1234 and "0000001234", while
        ' 0.125 gives 12.5, which rounds to 12.
        strResult &= Math.Round(Me.mCreditAmount * 100).ToString("0").PadLeft(10, "0"c)
        strResult &= Me.mReasonIndicator.ToString.PadLeft(1, "0"c)
        ' Filler2 is one character; an empty value is written as a single space.
        strResult &= Me.mFiller2.ToString.PadLeft(1, " "c)
        strResult &= Me.mReason.PadRight(20, " "c)
        strResult &= Me.mFiller3.ToString.PadLeft(24, " "c)
        ' CreditAccount is left-aligned in 27 characters and RemittanceInfo in 140, both padded
        ' with trailing spaces.
        strResult &= Me.mCreditAccount.PadRight(27, " "c)
        strResult &= Me.mRemittanceInfo.PadRight(140, " "c)
        strResult &= vbCrLf

        Return strResult

    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)

        Dim lstFields As New List(Of String)
        Dim intIndex As Integer = 0

        ' Widths sum to 247, matching MFAIBAN_00; the amount is the fifth slot, 10 characters
        ' starting at offset 24.
        Dim intFields() As Integer = {1, 3, 5, 15, 10, 1, 1, 20, 24, 27, 140}
        If strRecord.Length < intFields.Sum Then
            strRecord = strRecord.PadRight(intFields.Sum, " "c)
        End If
        For Each intLength As Integer In intFields
            ' Each slot is trimmed, so a right-aligned filler or a padded text field comes back
            ' without its spaces.
            lstFields.Add(strRecord.Substring(intIndex, intLength).Trim)
            intIndex += intLength
        Next

        mRecType = "0" & lstFields(0)
        mGroupIncNum = "0" & lstFields(1)
        ' RecordIncNum fills five digits, so "00042" reads as 42 and is written back as "00042".
        mRecordIncNum = "0" & lstFields(2)
        mFiller1 = lstFields(3)
        ' The amount text is converted to a number and divided by 100, the inverse of Serialize:
        ' "0000001234" becomes 12.34.
        mCreditAmount = lstFields(4) / 100
        mReasonIndicator = "0" & lstFields(5)
        mFiller2 = lstFields(6)
        mReason = lstFields(7)
        mFiller3 = lstFields(8)
        mCreditAccount = lstFields(9)
        mRemittanceInfo = lstFields(10)

    End Sub

#End Region

End Class
