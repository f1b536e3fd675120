''' <summary>
''' Debit-group record, one per group. It owns the credit records whose GroupIncNum matches. It is
''' also 247 characters wide.
''' </summary>
Public Class MFAIBAN_01
    Inherits Record

#Region " Private Variables "

    ''' <summary>
    ''' Serialize pads each value but never truncates it, so every field must fit its slot width
    ''' (RecType 1 digit, GroupIncNum 3, TapeType 2, and so on) for the line to stay 247 characters
    ''' with every later field in place.
    ''' </summary>
    Private mRecType As Byte
    Private mGroupIncNum As Integer
    Private mTapeType As Byte
    ''' <summary>
    ''' Serialize calls methods on the filler and account strings directly, so they must be set
    ''' before Serialize runs; Deserialize always sets them to trimmed strings.
    ''' </summary>
    Private mFiller1 As String
    Private mDebitDate As Long
    Private mTotalCreditAccounts As Integer
    ''' <summary>
    ''' Held in whole units here, while the record line stores it as cents.
    ''' </summary>
    Private mTotalDebitAmount As Double
    Private mFiller2 As String
    Private mDebitDate8 As Long
    Private mDebitAccount As String
    Private mFiller3 As String
    ''' <summary>
    ''' Serialize writes only this record's own line, never the credit records held in this list.
    ''' </summary>
    Private mMFAIBAN_02 As New List(Of MFAIBAN_02)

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
    Public Property TapeType() As Byte
        Get
            Return mTapeType
        End Get
        Set(ByVal value As Byte)
            mTapeType = value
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
    Public Property DebitDate() As Long
        Get
            Return mDebitDate
        End Get
        Set(ByVal value As Long)
            mDebitDate = value
        End Set
    End Property
    Public Property TotalCreditAccounts() As Integer
        Get
            Return mTotalCreditAccounts
        End Get
        Set(ByVal value As Integer)
            mTotalCreditAccounts = value
        End Set
    End Property
    Public Property TotalDebitAmount() As Double
        Get
            Return mTotalDebitAmount
        End Get
        Set(ByVal value As Double)
            mTotalDebitAmount = value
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
    Public Property DebitDate8() As Long
        Get
            Return mDebitDate8
        End Get
        Set(ByVal value As Long)
            mDebitDate8 = value
        End Set
    End Property
    Public Property DebitAccount() As String
        Get
            Return mDebitAccount
        End Get
        Set(ByVal value As String)
            mDebitAccount = value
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
    ''' <summary>
    ''' Replacing the list through this setter swaps the whole set of credit records this group
    ''' holds.
    ''' </summary>
    Public Property MFAIBAN_02() As List(Of MFAIBAN_02)
        Get
            Return mMFAIBAN_02
        End Get
        Set(ByVal value As List(Of MFAIBAN_02))
            mMFAIBAN_02 = value
        End Set
    End Property

#End Region

#Region " Public Methods "

    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        ' Only an over-long record fails; a shorter one passes here, and Deserialize pads it with
        ' spaces to full width.
        If strRecord.Length > 247 Then
            ' Unlike the header, a bad length here is reported only as a warning.
            Me.mErrorSeverity = ErrorSeverity.Warning
            ' These error fields come from Record and are set only on failure, so a caller should
            ' read them only after Validate returns False.
            Me.mErrorCode = "MFAIBAN01"
            Me.mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Function Serialize() As String

        ' Fields are appended in the fixed layout order, and each slot's width is set by its
        ' PadLeft or PadRight count.
        Dim strResult As String = String.Empty

        strResult &= Me.mRecType.ToString.PadLeft(1, "0"c)
        strResult &= Me.mGroupIncNum.ToString.PadLeft(3, "0"c)
        strResult &= Me.mTapeType.ToString.PadLeft(2, "0"c)
        ' The filler slots pad with spaces on the left, so their text is right-aligned.
        strResult &= Me.mFiller1.PadLeft(15, " "c)
        strResult &= Me.mDebitDate.ToString.PadLeft(6, "0"c)
        strResult &= Me.mTotalCreditAccounts.ToString.PadLeft(5, "0"c)
        ' The amount is written as whole cents, so 123.45 becomes "12345" and is zero-padded to 13
        ' digits.
        strResult &= Math.Round(Me.mTotalDebitAmount * 100).ToString("0").PadLeft(13, "0"c)
        strResult &= Me.mFiller2.PadLeft(27, " "c)
        strResult &= Me.mDebitDate8.ToString.PadLeft(8, "0"c)
        ' The debit account is the only text slot padded on the right, so its text is
        ' left-aligned.
        strResult &= Me.mDebitAccount.PadRight(27, " "c)
        strResult &= Me.mFiller3.ToString.PadLeft(140, " "c)
        ' When every field fits its slot, the returned string is 249 characters: the 247-character
        ' record plus the line break.
        strResult &= vbCrLf

        Return strResult

    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)

        Dim lstFields As New List(Of String)
        Dim intIndex As Integer = 0

        ' The widths sum to 247, the length Validate allows. Their order must match the
        ' assignments below and the order in Serialize.
        Dim intFields() As Integer = {1, 3, 2, 15, 6, 5, 13, 27, 8, 27, 140}
        ' Padding a short record keeps Substring from running past its end, so the missing
        ' trailing slots read as blank.
        If strRecord.Length < intFields.Sum Then
            strRecord = strRecord.PadRight(intFields.Sum, " "c)
        End If
        For Each intLength As Integer In intFields
            ' Trim strips the alignment spaces, so text fields come back bare and Serialize adds
            ' the padding again on output.
            lstFields.Add(strRecord.Substring(intIndex, intLength).Trim)
            intIndex += intLength
        Next

        ' The "0" prefix lets a blank slot convert to zero through the implicit string-to-number
        ' conversion: "" becomes "0" and gives 0, and "007" becomes "0007" and gives 7.
        mRecType = "0" & lstFields(0)
        mGroupIncNum = "0" & lstFields(1)
        mTapeType = "0" & lstFields(2)
        mFiller1 = lstFields(3)
        mDebitDate = "0" & lstFields(4)
        mTotalCreditAccounts = "0" & lstFields(5)
        ' The slot holds cents, so "0000000012345" becomes 123.45. This slot has no "0" prefix, so
        ' a blank amount cannot convert and throws.
        mTotalDebitAmount = lstFields(6) / 100
        mFiller2 = lstFields(7)
        ' DebitDate8 uses the same "0" prefix, so a blank 8-digit slot reads as 0.
        mDebitDate8 = "0" & lstFields(8)
        mDebitAccount = lstFields(9)
        mFiller3 = lstFields(10)

    End Sub

#End Region

End Class
