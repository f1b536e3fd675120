' Holds one 20 detail line of the SBATCH layout as 21 fixed-width fields totalling 210 characters,
' with monetary amounts stored as whole cents in 18-digit fields. Deserialize pads a line and
' slices it by a width table. Validate checks the length and the local account. Serialize writes
' the fields back in the same order and widths, followed by a line break. The file converter fills
' an instance from an IBAN-layout 20 record, converting its account on the way, and calls only
' Serialize on it.
Imports TorroVel.Utils

''' <summary>
''' Inherits Record, whose error fields mErrorSeverity, mErrorCode and mErrorDescription are filled
''' by Validate.
''' </summary>
Public Class SBATCH_20
    Inherits Record

    Private mRecType As Byte
    Public Property RecType() As Byte
        Get
            Return mRecType
        End Get
        Set(ByVal value As Byte)
            mRecType = value
        End Set
    End Property

    Private mServiceCode As Integer
    Public Property ServiceCode() As Integer
        Get
            Return mServiceCode
        End Get
        Set(ByVal value As Integer)
            mServiceCode = value
        End Set
    End Property

    Private mSno As Integer
    Public Property Sno() As Integer
        Get
            Return mSno
        End Get
        Set(ByVal value As Integer)
            mSno = value
        End Set
    End Property

    Private mRefNumber As String
    Public Property RefNumber() As String
        Get
            Return mRefNumber
        End Get
        Set(ByVal value As String)
            mRefNumber = value
        End Set
    End Property

    Private mAccount As String
    Public Property Account() As String
        Get
            Return mAccount
        End Get
        Set(ByVal value As String)
            mAccount = value
        End Set
    End Property

    Private mDCIndicator As Byte
    Public Property DCIndicator() As Byte
        Get
            Return mDCIndicator
        End Get
        Set(ByVal value As Byte)
            mDCIndicator = value
        End Set
    End Property

    Private mValEur As Long
    Public Property ValEur() As Long
        Get
            Return mValEur
        End Get
        Set(ByVal value As Long)
            mValEur = value
        End Set
    End Property

    Private mAvailableDate As Long
    Public Property AvailableDate() As Long
        Get
            Return mAvailableDate
        End Get
        Set(ByVal value As Long)
            mAvailableDate = value
        End Set
    End Property

    ''' <summary>
    ''' Kept in currency units; Serialize multiplies by 100 and Deserialize divides by 100, so only
    ''' two decimal places survive a round trip.
    ''' </summary>
    Private mAmount As Double
    Public Property Amount() As Double
        Get
            Return mAmount
        End Get
        Set(ByVal value As Double)
            mAmount = value
        End Set
    End Property

    Private mFinalAmount As Double
    Public Property FinalAmount() As Double
        Get
            Return mFinalAmount
        End Get
        Set(ByVal value As Double)
            mFinalAmount = value
        End Set
    End Property

    Private mAmountEuroFlag As Byte
    Public Property AmountEuroFlag() As Byte
        Get
            Return mAmountEuroFlag
        End Get
        Set(ByVal value As Byte)
            mAmountEuroFlag = value
        End Set
    End Property

    Private mJustification As String
    Public Property Justification() As String
        Get
            Return mJustification
        End Get
        Set(ByVal value As String)
            mJustification = value
        End Set
    End Property

    Private mJustificationCode As Long
    Public Property JustificationCode() As Long
        Get
            Return mJustificationCode
        End Get
        Set(ByVal value As Long)
            mJustificationCode = value
        End Set
    End Property

    Private mRejectionCode As Byte
    Public Property RejectionCode() As Byte
        Get
            Return mRejectionCode
        End Get
        Set(ByVal value As Byte)
            mRejectionCode = value
        End Set
    End Property

    Private mCustomerData As String
    Public Property CustomerData() As String
        Get
            Return mCustomerData
        End Get
        Set(ByVal value As String)
            mCustomerData = value
        End Set
    End Property

    Private mVSAccount As String
    Public Property VSAccount() As String
        Get
            Return mVSAccount
        End Get
        Set(ByVal value As String)
            mVSAccount = value
        End Set
    End Property

    Private mPartDebit As Byte
    Public Property PartDebit() As Byte
        Get
            Return mPartDebit
        End Get
        Set(ByVal value As Byte)
            mPartDebit = value
        End Set
    End Property

    Private mExtProtocole As Long
    Public Property ExtProtocole() As Long
        Get
            Return mExtProtocole
        End Get
        Set(ByVal value As Long)
            mExtProtocole = value
        End Set
    End Property

    Private mSeqDate As Long
    Public Property SeqDate() As Long
        Get
            Return mSeqDate
        End Get
        Set(ByVal value As Long)
            mSeqDate = value
        End Set
    End Property

    Private mSeqTime As Long
    Public Property SeqTime() As Long
        Get
            Return mSeqTime
        End Get
        Set(ByVal value As Long)
            mSeqTime = value
        End Set
    End Property

    Private mFiller As String
    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(ByVal value As String)
            mFiller = value
        End Set
    End Property

    ''' <summary>
    ''' Expects Deserialize or the Account setter to have run first, because the account check reads
    ''' mAccount rather than strRecord.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean

        ' The limit equals the sum of the width table in Deserialize
        ' (2+4+3+40+15+1+8+8+18+18+1+20+6+2+20+15+1+6+8+8+6 = 210). Shorter lines are accepted
        ' because they get padded.
        If strRecord.Length > 210 Then
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "SBATCH_20"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        ' An invalid account is not fatal: the warning is recorded, the account is replaced by 15
        ' zeros and True is returned. A caller that only acts on False therefore keeps the record
        ' with the zeroed account.
        If Not Validation.ValidateLocalAccount(mAccount) Then
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "SBATCH_20"
            mErrorDescription = "Η εγγραφή μετατράπηκε με μηδενισμό του λογαριασμού, διότι ο λογαριασμός '" + mAccount + "' δεν είναι έγκυρος."
            mAccount = New String("0", 15)
            Return True
        End If

        Return True

    End Function

    ''' <summary>
    ''' Field order and widths here must match arrFieldLengths in Deserialize, or a serialized line
    ''' no longer parses back into the same fields.
    ''' </summary>
    Public Overrides Function Serialize() As String
        Dim strRecord As String = String.Empty
        strRecord &= mRecType.ToString.PadLeft(2, "0")
        strRecord &= mServiceCode.ToString.PadLeft(4, "0")
        strRecord &= mSno.ToString.PadLeft(3, "0")
        ' A Nothing text field becomes all spaces of its width; text longer than the width is not
        ' cut and shifts later fields.
        strRecord &= If(mRefNumber Is Nothing, New String(" ", 40).ToString, mRefNumber.PadRight(40, " "))
        strRecord &= If(mAccount Is Nothing, New String(" ", 15).ToString, mAccount.PadRight(15, " "))
        ' Single-digit fields assume values 0 to 9; a Byte of 10 or more writes two characters and
        ' shifts every later field.
        strRecord &= mDCIndicator.ToString.PadLeft(1, "0")
        strRecord &= mValEur.ToString.PadLeft(8, "0")
        strRecord &= mAvailableDate.ToString.PadLeft(8, "0")
        ' Amounts become whole cents with Math.Round, which rounds halves to even: 1234.56 becomes
        ' 123456 and then "000000000000123456", while 0.125 becomes 12.5 and rounds to 12.
        strRecord &= Math.Round(mAmount * 100).ToString("0").PadLeft(18, "0")
        strRecord &= Math.Round(mFinalAmount * 100).ToString("0").PadLeft(18, "0")
        strRecord &= mAmountEuroFlag.ToString.PadLeft(1, "0")
        strRecord &= If(mJustification Is Nothing, New String(" ", 20).ToString, mJustification.PadRight(20, " "))
        strRecord &= mJustificationCode.ToString.PadLeft(6, "0")
        strRecord &= mRejectionCode.ToString.PadLeft(2, "0")
        strRecord &= If(mCustomerData Is Nothing, New String(" ", 20).ToString, mCustomerData.PadRight(20, " "))
        strRecord &= If(mVSAccount Is Nothing, New String(" ", 15).ToString, mVSAccount.PadRight(15, " "))
        strRecord &= mPartDebit.ToString.PadLeft(1, "0")
        strRecord &= mExtProtocole.ToString.PadLeft(6, "0")
        strRecord &= mSeqDate.ToString.PadLeft(8, "0")
        strRecord &= mSeqTime.ToString.PadLeft(8, "0")
        strRecord &= If(mFiller Is Nothing, New String(" ", 6).ToString, mFiller.PadRight(6, " "))

        ' vbNewLine adds a CR LF pair, so a full record returns as 212 characters.
        strRecord &= vbNewLine

        Return strRecord
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)

        Dim arrRecordAsFields As New List(Of String)
        ' Widths of the 21 fields in layout order; position i in this table is index i of
        ' arrRecordAsFields below.
        Dim arrFieldLengths() As Integer = {2, 4, 3, 40, 15, 1, 8, 8, 18, 18, 1, 20, 6, 2, 20, 15, 1, 6, 8, 8, 6}
        Dim iCurrentPos As Integer = 0

        ' Short lines, such as ones whose trailing spaces were stripped, are padded so every
        ' Substring below stays in range.
        If strRecord.Length < arrFieldLengths.Sum Then
            strRecord = strRecord.PadRight(arrFieldLengths.Sum, " ")
        End If

        For Each iLength As Integer In arrFieldLengths
            arrRecordAsFields.Add(strRecord.Substring(iCurrentPos, iLength))
            iCurrentPos += iLength
        Next

        ' The "0" prefix leaves a digit string's value unchanged, e.g. "0" + "0007" gives 7.
        mRecType = CByte("0" + arrRecordAsFields(0))
        mServiceCode = CInt("0" + arrRecordAsFields(1))
        mSno = CInt("0" + arrRecordAsFields(2))
        ' Text fields keep their padding spaces; Serialize re-pads them to the same width, so a
        ' round trip keeps their length.
        mRefNumber = arrRecordAsFields(3)
        mAccount = arrRecordAsFields(4)
        mDCIndicator = CByte("0" + arrRecordAsFields(5))
        mValEur = CLng("0" + arrRecordAsFields(6))
        mAvailableDate = CLng("0" + arrRecordAsFields(7))
        ' Reverses the cents encoding: "000000000000123456" becomes 123456 and then 1234.56.
        mAmount = CDbl("0" + arrRecordAsFields(8)) / 100
        mFinalAmount = CDbl("0" + arrRecordAsFields(9)) / 100
        mAmountEuroFlag = CByte("0" + arrRecordAsFields(10))
        mJustification = arrRecordAsFields(11)
        mJustificationCode = CLng("0" + arrRecordAsFields(12))
        mRejectionCode = CByte("0" + arrRecordAsFields(13))
        mCustomerData = arrRecordAsFields(14)
        mVSAccount = arrRecordAsFields(15)
        mPartDebit = CByte("0" + arrRecordAsFields(16))
        mExtProtocole = CLng("0" + arrRecordAsFields(17))
        mSeqDate = CLng("0" + arrRecordAsFields(18))
        mSeqTime = CLng("0" + arrRecordAsFields(19))
        mFiller = arrRecordAsFields(20)

    End Sub

End Class
