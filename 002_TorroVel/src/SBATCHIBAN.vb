''' <summary>
''' 10 Record of Beneficiaries
''' </summary>
Public Class SBATCHIBAN_10
  Inherits TorroVel.Record

  ''' <summary>
  ''' RecType
  ''' Record Identifier
  ''' 10
  ''' PIC 99
  ''' </summary>
  Private mRecType As Byte
  ''' <summary>
  ''' Record Identifier
  ''' 10
  ''' </summary>
  Public Property RecType() As Byte
    Get
      Return mRecType
    End Get
    Set(ByVal value As Byte)
      mRecType = value
    End Set
  End Property

  ''' <summary>
  ''' ServiceCode
  ''' Payment Service
  ''' 3903
  ''' PIC 9999
  ''' </summary>
  Private mServiceCode As Integer
  ''' <summary>
  ''' Payment Service
  ''' 3903
  ''' </summary>
  Public Property ServiceCode() As Integer
    Get
      Return mServiceCode
    End Get
    Set(ByVal value As Integer)
      mServiceCode = value
    End Set
  End Property

  ''' <summary>
  ''' Sno
  ''' 2Record Serial Number
  ''' PIC 999
  ''' </summary>
  Private mSno As Integer
  ''' <summary>
  ''' 2Record Serial Number
  ''' </summary>
  Public Property Sno() As Integer
    Get
      Return mSno
    End Get
    Set(ByVal value As Integer)
      mSno = value
    End Set
  End Property

  ''' <summary>
  ''' Ref
  ''' Payment Reference
  ''' PIC X(40)
  ''' </summary>
  Private mRef As String
  ''' <summary>
  ''' Payment Reference
  ''' 40
  ''' </summary>
  Public Property Ref() As String
    Get
      Return mRef
    End Get
    Set(ByVal value As String)
      mRef = value
    End Set
  End Property

  ''' <summary>
  ''' Account
  ''' 4Account Number
  ''' PIC X(27)
  ''' </summary>
  Private mAccount As String
  ''' <summary>
  ''' Account Number
  ''' </summary>
  Public Property Account() As String
    Get
      Return mAccount
    End Get
    Set(ByVal value As String)
      mAccount = value
    End Set
  End Property

  ''' <summary>
  ''' DC Indicator
  ''' 27
  ''' 0=Credit
  ''' 1=Debit
  ''' PIC 9
  ''' </summary>
  Private mDCIndicator As Byte
  ''' <summary>
  ''' DC Indicator
  ''' 0=Credit
  ''' 1=Debit
  ''' </summary>
  Public Property DCIndicator() As Byte
    Get
      Return mDCIndicator
    End Get
    Set(ByVal value As Byte)
      mDCIndicator = value
    End Set
  End Property

  ''' <summary>
  ''' Val Eur
  ''' 28
  ''' Execution Date
  ''' PIC 9(8)
  ''' </summary>
  Private mValEur As Long
  ''' <summary>
  ''' Execution Date
  ''' </summary>
  Public Property ValEur() As Long
    Get
      Return mValEur
    End Get
    Set(ByVal value As Long)
      mValEur = value
    End Set
  End Property


  ''' <summary>
  ''' Available Date
  ''' 29
  ''' Available Date
  ''' PIC 9(8)
  ''' </summary>
  Private mAvailableDate As Long
  ''' <summary>
  ''' Available Date
  ''' </summary>
  Public Property AvailableDate() As Long
    Get
      Return mAvailableDate
    End Get
    Set(ByVal value As Long)
      mAvailableDate = value
    End Set
  End Property


  ''' <summary>
  ''' Amount
  ''' 31
  ''' Amount
  ''' PIC 9(16)V99
  ''' </summary>
  Private mAmount As Double
  ''' <summary>
  ''' Amount
  ''' </summary>
  Public Property Amount() As Double
    Get
      Return mAmount
    End Get
    Set(ByVal value As Double)
      mAmount = value
    End Set
  End Property

  ''' <summary>
  ''' Final Amount
  ''' 32
  ''' Final Amount
  ''' PIC 9(16)V99
  ''' </summary>
  Private mFinalAmount As Double
  ''' <summary>
  ''' Final Amount
  ''' </summary>
  Public Property FinalAmount() As Double
    Get
      Return mFinalAmount
    End Get
    Set(ByVal value As Double)
      mFinalAmount = value
    End Set
  End Property

  ''' <summary>
  ''' Amount Euro Flag
  ''' 33
  ''' </summary>
  Private mAmountEuroFlag As Byte
  ''' <summary>
  ''' Amount Euro Flag
  ''' </summary>
  Public Property AmountEuroFlag() As Byte
    Get
      Return mAmountEuroFlag
    End Get
    Set(ByVal value As Byte)
      mAmountEuroFlag = value
    End Set
  End Property

  ''' <summary>
  ''' Justification
  ''' 34
  ''' Justification
  ''' PIC X(20)
  ''' </summary>
  Private mJustification As String
  ''' <summary>
  ''' Justification
  ''' </summary>
  Public Property Justification() As String
    Get
      Return mJustification
    End Get
    Set(ByVal value As String)
      mJustification = value
    End Set
  End Property

  ''' <summary>
  ''' Justification Code
  ''' 35
  ''' Justification Code
  ''' PIC 9(6)
  ''' </summary>
  Private mJustificationCode As Long
  ''' <summary>
  ''' Justification Code
  ''' </summary>
  Public Property JustificationCode() As Long
    Get
      Return mJustificationCode
    End Get
    Set(ByVal value As Long)
      mJustificationCode = value
    End Set
  End Property

  ''' <summary>
  ''' RejectionCode
  ''' 35
  ''' Rejection Code
  ''' PIC 99
  ''' </summary>
  Private mRejectionCode As Byte
  ''' <summary>
  ''' Rejection Code
  ''' </summary>
  Public Property RejectionCode() As Byte
    Get
      Return mRejectionCode
    End Get
    Set(ByVal value As Byte)
      mRejectionCode = value
    End Set
  End Property

  ''' <summary>
  ''' Customer Data
  ''' 37
  ''' 20
  ''' PIC X(20)
  ''' </summary>
  Private mCustomerData As String
  ''' <summary>
  ''' Customer Data
  ''' </summary>
  Public Property CustomerData() As String
    Get
      Return mCustomerData
    End Get
    Set(ByVal value As String)
      mCustomerData = value
    End Set
  End Property

  ''' <summary>
  ''' Filler
  ''' 39
  ''' Filler
  ''' PIC X(402)
  ''' </summary>
  Private mFiller As String
  ''' <summary>
  ''' Filler
  ''' </summary>
  Public Property Filler() As String
    Get
      Return mFiller
    End Get
    Set(ByVal value As String)
      mFiller = value
    End Set
  End Property

  ''' <summary>
  ''' Extra Data
  ''' </summary>
  Private mSB_20 As New List(Of SBATCHIBAN_20)
  ''' <summary>
  ''' Starts as an empty list, not Nothing, though the setter can still replace it with Nothing.
  ''' Its records are not written by this class's Serialize.
  ''' </summary>
  Public Property SB_20() As List(Of SBATCHIBAN_20)
    Get
      Return mSB_20
    End Get
    Set(ByVal value As List(Of SBATCHIBAN_20))
      mSB_20 = value
    End Set
  End Property

  ''' <summary>
  ''' Extra Data
  ''' </summary>
  Private mSB_30 As New SBATCHIBAN_30
  ''' <summary>
  ''' Starts as a new SBATCHIBAN_30 instance and, like SB_20, is not part of this record's line.
  ''' </summary>
  Public Property SB_30() As SBATCHIBAN_30
    Get
      Return mSB_30
    End Get
    Set(ByVal value As SBATCHIBAN_30)
      mSB_30 = value
    End Set
  End Property


  ''' <summary>
  ''' Only an over-long line is rejected; a shorter one passes here and Deserialize pads it. On
  ''' failure the inherited error fields get Warning severity and code SBATCHIBAN_10, and False is
  ''' returned. Serialize output is 580 characters plus vbCrLf, so check a line without its line
  ''' break, since 582 characters would fail.
  ''' </summary>
  Public Overrides Function Validate(ByVal strRecord As String) As Boolean
    If strRecord.Length > 580 Then
      mErrorSeverity = TorroVel.ErrorSeverity.Warning
      mErrorCode = "SBATCHIBAN_10"
      mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Builds one 580-character line plus vbCrLf. Only this record's own fields are written; the
  ''' records in SB_20 and SB_30 must be serialized on their own. Field order and widths must stay
  ''' in step with aryFieldLengths in Deserialize.
  ''' </summary>
  Public Overrides Function Serialize() As String
    Dim strResult As String = String.Empty

    ' Numbers are zero-padded on the left and text is space-padded on the right. Padding never
    ' shortens a value, so each value must fit its width (RecType 0-99, ServiceCode up to 4
    ' digits, Sno up to 3), or every later field shifts. Example: Sno 7 is written as "007".
    strResult &= mRecType.ToString.PadLeft(2, "0")
    strResult &= mServiceCode.ToString.PadLeft(4, "0")
    strResult &= mSno.ToString.PadLeft(3, "0")
    ' A Nothing reference writes 40 spaces, so an unset text field still keeps the layout.
    strResult &= (If(mRef IsNot Nothing, mRef.PadRight(40, " "), "".PadRight(40, " "))).ToString
    strResult &= (If(mAccount IsNot Nothing, mAccount.PadRight(27, " "), "".PadRight(27, " "))).ToString
    strResult &= mDCIndicator.ToString.PadLeft(1, "0")
    strResult &= mValEur.ToString.PadLeft(8, "0")
    strResult &= mAvailableDate.ToString.PadLeft(8, "0")
    ' The amount is held with two decimals and written as whole hundredths in 18 digits.
    ' Example: 12.34 becomes 1234, written as "000000000000001234". The product is rounded to
    ' whole hundredths, so the text holds digits only.
    strResult &= Math.Round(mAmount * 100).ToString("0").PadLeft(18, "0")
    strResult &= Math.Round(mFinalAmount * 100).ToString("0").PadLeft(18, "0")
    strResult &= mAmountEuroFlag.ToString.PadLeft(1, "0")
    strResult &= (If(mJustification IsNot Nothing, mJustification.PadRight(20, " "), "".PadRight(20, " "))).ToString
    strResult &= mJustificationCode.ToString.PadLeft(6, "0")
    strResult &= mRejectionCode.ToString.PadLeft(2, "0")
    strResult &= (If(mCustomerData IsNot Nothing, mCustomerData.PadRight(20, " "), "".PadRight(20, " "))).ToString
    ' The filler completes the fixed length: 178 characters of fields before it plus 402 make
    ' 580.
    strResult &= (If(mFiller IsNot Nothing, mFiller.PadRight(402, " "), "".PadRight(402, " "))).ToString
    strResult &= vbCrLf

    Return strResult
  End Function

  ''' <summary>
  ''' Reads one line by fixed offsets counted from zero: Ref 9, Account 49, ValEur 77,
  ''' AvailableDate 85, Amount 93, FinalAmount 111, Justification 130, CustomerData 158, Filler
  ''' 178. strRecord must not be Nothing, as its Length is read first.
  ''' </summary>
  Public Overrides Sub Deserialize(ByVal strRecord As String)

    Dim aryFields As New List(Of String)
    ' These widths add up to 580 and must match the order and widths written by Serialize.
    Dim aryFieldLengths() As Integer = {2, 4, 3, 40, 27, 1, 8, 8, 18, 18, 1, 20, 6, 2, 20, 402}
    Dim intCurrentPos As Integer = 0
    Dim intLength As Integer

    ' A line shorter than 580, for example one whose trailing blanks were stripped, is padded
    ' with spaces so every Substring stays in range, and the missing fields then read as zero or
    ' as spaces. A line longer than 580 is not rejected here: characters past position 580 are
    ' ignored.
    If strRecord.Length < aryFieldLengths.Sum Then
      strRecord = strRecord.PadRight(aryFieldLengths.Sum, " ")
    End If

    For Each intLength In aryFieldLengths
      aryFields.Add(strRecord.Substring(intCurrentPos, intLength))
      intCurrentPos += intLength
    Next

    ' The leading "0" turns an all-space field into zero instead of a failed conversion, and
    ' leaves a digit value unchanged. A field holding any other non-digit text still throws
    ' InvalidCastException.
    mRecType = CByte("0" & aryFields(0))
    mServiceCode = CInt("0" & aryFields(1))
    mSno = CInt("0" & aryFields(2))
    ' Text fields keep their padding spaces, so a read value has its full width and writes back
    ' unchanged; trim before comparing.
    mRef = aryFields(3)
    mAccount = aryFields(4)
    mDCIndicator = CByte("0" & aryFields(5))
    mValEur = CLng("0" & aryFields(6))
    mAvailableDate = CLng("0" & aryFields(7))
    ' Reverses the scaling in Serialize: "000000000000001234" reads as 12.34.
    mAmount = CDbl("0" & aryFields(8)) / 100
    mFinalAmount = CDbl("0" & aryFields(9)) / 100
    mAmountEuroFlag = CByte("0" & aryFields(10))
    mJustification = aryFields(11)
    mJustificationCode = CLng("0" & aryFields(12))
    mRejectionCode = CByte("0" & aryFields(13))
    mCustomerData = aryFields(14)
    mFiller = aryFields(15)
  End Sub
End Class

''' <summary>
''' 20 Record of Beneficiaries - Parallography
''' </summary>
Public Class SBATCHIBAN_20
  Inherits TorroVel.Record

  ''' <summary>
  ''' RecType
  ''' Record Identifier
  ''' 20
  ''' PIC 99
  ''' </summary>
  Private mRecType As Byte
  ''' <summary>
  ''' Record Identifier
  ''' 20
  ''' </summary>
  Public Property RecType() As Byte
    Get
      Return mRecType
    End Get
    Set(ByVal value As Byte)
      mRecType = value
    End Set
  End Property

  ''' <summary>
  ''' ServiceCode
  ''' Payment Service
  ''' 3903
  ''' PIC 9999
  ''' </summary>
  Private mServiceCode As Integer
  ''' <summary>
  ''' Payment Service
  ''' 3903
  ''' </summary>
  Public Property ServiceCode() As Integer
    Get
      Return mServiceCode
    End Get
    Set(ByVal value As Integer)
      mServiceCode = value
    End Set
  End Property

  ''' <summary>
  ''' Sno
  ''' 2Record Serial Number
  ''' PIC 999
  ''' </summary>
  Private mSno As Integer
  ''' <summary>
  ''' 2Record Serial Number
  ''' </summary>
  Public Property Sno() As Integer
    Get
      Return mSno
    End Get
    Set(ByVal value As Integer)
      mSno = value
    End Set
  End Property

  ''' <summary>
  ''' RefNumber
  ''' Payment Reference
  ''' PIC X(40)
  ''' </summary>
  Private mRefNumber As String
  ''' <summary>
  ''' Payment Reference
  ''' 40
  ''' </summary>
  Public Property RefNumber() As String
    Get
      Return mRefNumber
    End Get
    Set(ByVal value As String)
      mRefNumber = value
    End Set
  End Property

  ''' <summary>
  ''' Account
  ''' 4Account Number
  ''' PIC X(27)
  ''' </summary>
  Private mAccount As String
  ''' <summary>
  ''' Account Number
  ''' </summary>
  Public Property Account() As String
    Get
      Return mAccount
    End Get
    Set(ByVal value As String)
      mAccount = value
    End Set
  End Property

  ''' <summary>
  ''' DC Indicator
  ''' 27
  ''' 0=Credit
  ''' 1=Debit
  ''' PIC 9
  ''' </summary>
  Private mDCIndicator As Byte
  ''' <summary>
  ''' DC Indicator
  ''' 0=Credit
  ''' 1=Debit
  ''' </summary>
  Public Property DCIndicator() As Byte
    Get
      Return mDCIndicator
    End Get
    Set(ByVal value As Byte)
      mDCIndicator = value
    End Set
  End Property


  ''' <summary>
  ''' Val Eur
  ''' 28
  ''' Execution Date
  ''' PIC 9(8)
  ''' </summary>
  Private mValEur As Long
  ''' <summary>
  ''' Execution Date
  ''' </summary>
  Public Property ValEur() As Long
    Get
      Return mValEur
    End Get
    Set(ByVal value As Long)
      mValEur = value
    End Set
  End Property


  ''' <summary>
  ''' Available Date
  ''' 29
  ''' Available Date
  ''' PIC 9(8)
  ''' </summary>
  Private mAvailableDate As Long
  ''' <summary>
  ''' Available Date
  ''' </summary>
  Public Property AvailableDate() As Long
    Get
      Return mAvailableDate
    End Get
    Set(ByVal value As Long)
      mAvailableDate = value
    End Set
  End Property


  ''' <summary>
  ''' Amount
  ''' 31
  ''' Amount
  ''' PIC 9(16)v99
  ''' </summary>
  Private mAmount As Double
  ''' <summary>
  ''' Amount
  ''' </summary>
  Public Property Amount() As Double
    Get
      Return mAmount
    End Get
    Set(ByVal value As Double)
      mAmount = value
    End Set
  End Property

  ''' <summary>
  ''' Final Amount
  ''' 32
  ''' Final Amount
  ''' PIC 9(16)v99
  ''' </summary>
  Private mFinalAmount As Double
  ''' <summary>
  ''' Final Amount
  ''' </summary>
  Public Property FinalAmount() As Double
    Get
      Return mFinalAmount
    End Get
    Set(ByVal value As Double)
      mFinalAmount = value
    End Set
  End Property

  ''' <summary>
  ''' Amount Euro Flag
  ''' 33
  ''' </summary>
  Private mAmountEuroFlag As Byte
  ''' <summary>
  ''' Amount Euro Flag
  ''' </summary>
  Public Property AmountEuroFlag() As Byte
    Get
      Return mAmountEuroFlag
    End Get
    Set(ByVal value As Byte)
      mAmountEuroFlag = value
    End Set
  End Property

  ''' <summary>
  ''' Justification
  ''' 34
  ''' Justification
  ''' PIC X(20)
  ''' </summary>
  Private mJustification As String
  ''' <summary>
  ''' Justification
  ''' </summary>
  Public Property Justification() As String
    Get
      Return mJustification
    End Get
    Set(ByVal value As String)
      mJustification = value
    End Set
  End Property

  ''' <summary>
  ''' Justification Code
  ''' 35
  ''' Justification Code
  ''' PIC 9(6)
  ''' </summary>
  Private mJustificationCode As Long
  ''' <summary>
  ''' Justification Code
  ''' </summary>
  Public Property JustificationCode() As Long
    Get
      Return mJustificationCode
    End Get
    Set(ByVal value As Long)
      mJustificationCode = value
    End Set
  End Property

  ''' <summary>
  ''' RejectionCode
  ''' 35
  ''' Rejection Code
  ''' PIC 99
  ''' </summary>
  Private mRejectionCode As Byte
  ''' <summary>
  ''' Rejection Code
  ''' </summary>
  Public Property RejectionCode() As Byte
    Get
      Return mRejectionCode
    End Get
    Set(ByVal value As Byte)
      mRejectionCode = value
    End Set
  End Property

  ''' <summary>
  ''' Customer Data
  ''' 37
  ''' 20
  ''' PIC X(20)
  ''' </summary>
  Private mCustomerData As String
  ''' <summary>
  ''' Customer Data
  ''' </summary>
  Public Property CustomerData() As String
    Get
      Return mCustomerData
    End Get
    Set(ByVal value As String)
      mCustomerData = value
    End Set
  End Property


  ''' <summary>
  ''' VSAccount
  ''' 38
  ''' Virtual Salary Account
  ''' PIC X(15)
  ''' </summary>
  Private mVSAccount As String
  ''' <summary>
  ''' Virtual Salary Account
  ''' </summary>
  Public Property VSAccount() As String
    Get
      Return mVSAccount
    End Get
    Set(ByVal value As String)
      mVSAccount = value
    End Set
  End Property

  ''' <summary>
  ''' PartDebit
  ''' 39
  ''' 9 0 NO PART DEBIT,1 DEBIT 1ST BENEFICIARY,2 SECOND BENEFICIARY ......
  ''' PIC 9
  ''' </summary>
  Private mPartDebit As Byte
  ''' <summary>
  ''' PartDebit
  ''' </summary>
  Public Property PartDebit() As Byte
    Get
      Return mPartDebit
    End Get
    Set(ByVal value As Byte)
      mPartDebit = value
    End Set
  End Property

  ''' <summary>
  ''' ExtProtocole
  ''' 40
  ''' ExtProtocole
  ''' PIC 9(6)
  ''' </summary>
  Private mExtProtocole As Long
  ''' <summary>
  ''' ExtProtocole
  ''' </summary>
  Public Property ExtProtocole() As Long
    Get
      Return mExtProtocole
    End Get
    Set(ByVal value As Long)
      mExtProtocole = value
    End Set
  End Property

  ''' <summary>
  ''' SeqDate
  ''' 41
  ''' SeqDate
  ''' PIC 9(8)
  ''' </summary>
  Private mSeqDate As Long
  ''' <summary>
  ''' SeqDate
  ''' </summary>
  Public Property SeqDate() As Long
    Get
      Return mSeqDate
    End Get
    Set(ByVal value As Long)
      mSeqDate = value
    End Set
  End Property

  ''' <summary>
  ''' SeqTime
  ''' 42
  ''' SeqTime
  ''' PIC 9(8)
  ''' </summary>
  Private mSeqTime As Long
  ''' <summary>
  ''' SeqTime
  ''' </summary>
  Public Property SeqTime() As Long
    Get
      Return mSeqTime
    End Get
    Set(ByVal value As Long)
      mSeqTime = value
    End Set
  End Property

  ''' <summary>
  ''' Rbr
  ''' 43
  ''' Sequence number of payment by line
  ''' PIC 9(4)
  ''' </summary>
  Private mRbr As Integer
  ''' <summary>
  ''' Sequence number of payment by line
  ''' </summary>
  Public Property Rbr() As Integer
    Get
      Return mRbr
    End Get
    Set(ByVal value As Integer)
      mRbr = value
    End Set
  End Property

  ''' <summary>
  ''' PSDPtype
  ''' 44
  ''' </summary>
  Private mPSDPtype As Byte
  ''' <summary>
  ''' PSDPtype
  ''' </summary>
  Public Property PSDPtype() As Byte
    Get
      Return mPSDPtype
    End Get
    Set(ByVal value As Byte)
      mPSDPtype = value
    End Set
  End Property

  ''' <summary>
  ''' PSDIdentifier
  ''' 45
  ''' </summary>
  Private mPSDIdentifier As String
  ''' <summary>
  ''' PSDIdentifier
  ''' </summary>
  Public Property PSDIdentifier() As String
    Get
      Return mPSDIdentifier
    End Get
    Set(ByVal value As String)
      mPSDIdentifier = value
    End Set
  End Property

  ''' <summary>
  ''' PSDAlphaNetID
  ''' 45
  ''' PSDAlphaNetID
  ''' PIC 9(10)
  ''' </summary>
  Private mPSDAlphaNetID As Long
  ''' <summary>
  ''' PSDAlphaNetID
  ''' </summary>
  Public Property PSDAlphaNetID() As Long
    Get
      Return mPSDAlphaNetID
    End Get
    Set(ByVal value As Long)
      mPSDAlphaNetID = value
    End Set
  End Property

  ''' <summary>
  ''' PSDLiteral
  ''' 46
  ''' 120 PSDLiteral
  ''' PIC X(120)
  ''' </summary>
  Private mPSDLiteral As String
  ''' <summary>
  ''' PSDLiteral
  ''' </summary>
  Public Property PSDLiteral() As String
    Get
      Return mPSDLiteral
    End Get
    Set(ByVal value As String)
      mPSDLiteral = value
    End Set
  End Property

  ''' <summary>
  ''' Has no width note of its own; Serialize and Deserialize both use 140 characters, between
  ''' PSDLiteral and AmountXN.
  ''' </summary>
  Private mPSDRemittanceInfo As String
  ''' <summary>
  ''' Supplementary information for the payer
  ''' </summary>
  Public Property PSDRemittanceInfo() As String
    Get
      Return mPSDRemittanceInfo
    End Get
    Set(ByVal value As String)
      mPSDRemittanceInfo = value
    End Set
  End Property


  ''' <summary>
  ''' AmountXN
  ''' 69
  ''' 48
  ''' Amount in Foreign Currency
  ''' PIC 9(16)V99
  ''' </summary>
  Private mAmountXN As Double
  ''' <summary>
  ''' Amount in Foreign Currency
  ''' </summary>
  Public Property AmountXN() As Double
    Get
      Return mAmountXN
    End Get
    Set(ByVal value As Double)
      mAmountXN = value
    End Set
  End Property

  ''' <summary>
  ''' AmountEur
  ''' 70
  ''' Amount in Euro
  ''' PIC 9(16)V99
  ''' </summary>
  Private mAmountEur As Double
  ''' <summary>
  ''' Amount in Euro
  ''' </summary>
  Public Property AmountEur() As Double
    Get
      Return mAmountEur
    End Get
    Set(ByVal value As Double)
      mAmountEur = value
    End Set
  End Property

  ''' <summary>
  ''' Filler
  ''' 71
  ''' Filler
  ''' PIC X(32)
  ''' </summary>
  Private mFiller As String
  ''' <summary>
  ''' Filler
  ''' </summary>
  Public Property Filler() As String
    Get
      Return mFiller
    End Get
    Set(ByVal value As String)
      mFiller = value
    End Set
  End Property

  ''' <summary>
  ''' Same length rule as SBATCHIBAN_10, reported with code SBATCHIBAN_20.
  ''' </summary>
  Public Overrides Function Validate(ByVal strRecord As String) As Boolean
    If strRecord.Length > 580 Then
      mErrorSeverity = TorroVel.ErrorSeverity.Warning
      mErrorCode = "SBATCHIBAN_20"
      mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' The first 178 characters use the same widths and order as SBATCHIBAN_10; the layouts differ
  ''' from offset 178 on.
  ''' </summary>
  Public Overrides Function Serialize() As String
    Dim strResult As String = String.Empty

    strResult &= mRecType.ToString.PadLeft(2, "0")
    strResult &= mServiceCode.ToString.PadLeft(4, "0")
    strResult &= mSno.ToString.PadLeft(3, "0")
    strResult &= (If(mRefNumber IsNot Nothing, mRefNumber.PadRight(40, " "), "".PadRight(40, " "))).ToString
    strResult &= (If(mAccount IsNot Nothing, mAccount.PadRight(27, " "), "".PadRight(27, " "))).ToString
    strResult &= mDCIndicator.ToString.PadLeft(1, "0")
    strResult &= mValEur.ToString.PadLeft(8, "0")
    strResult &= mAvailableDate.ToString.PadLeft(8, "0")
    strResult &= Math.Round(mAmount * 100).ToString("0").PadLeft(18, "0")
    strResult &= Math.Round(mFinalAmount * 100).ToString("0").PadLeft(18, "0")
    strResult &= mAmountEuroFlag.ToString.PadLeft(1, "0")
    strResult &= (If(mJustification IsNot Nothing, mJustification.PadRight(20, " "), "".PadRight(20, " "))).ToString
    strResult &= mJustificationCode.ToString.PadLeft(6, "0")
    strResult &= mRejectionCode.ToString.PadLeft(2, "0")
    strResult &= (If(mCustomerData IsNot Nothing, mCustomerData.PadRight(20, " "), "".PadRight(20, " "))).ToString
    strResult &= (If(mVSAccount IsNot Nothing, mVSAccount.PadRight(15, " "), "".PadRight(15, " "))).ToString
    strResult &= mPartDebit.ToString.PadLeft(1, "0")
    strResult &= mExtProtocole.ToString.PadLeft(6, "0")
    strResult &= mSeqDate.ToString.PadLeft(8, "0")
    strResult &= mSeqTime.ToString.PadLeft(8, "0")
    strResult &= mRbr.ToString.PadLeft(4, "0")
    ' PSDPtype is written as two digits, so it must stay within 0-99.
    strResult &= mPSDPtype.ToString.PadLeft(2, "0")
    strResult &= (If(mPSDIdentifier IsNot Nothing, mPSDIdentifier.PadRight(20, " "), "".PadRight(20, " "))).ToString
    ' Ten digits reach 9,999,999,999, beyond the Integer limit of 2,147,483,647, so this value
    ' needs its Long type.
    strResult &= mPSDAlphaNetID.ToString.PadLeft(10, "0")
    strResult &= (If(mPSDLiteral IsNot Nothing, mPSDLiteral.PadRight(120, " "), "".PadRight(120, " "))).ToString
    strResult &= (If(mPSDRemittanceInfo IsNot Nothing, mPSDRemittanceInfo.PadRight(140, " "), "".PadRight(140, " "))).ToString
    ' Same whole-hundredths rule as Amount: 50.5 is written as 5050, zero-padded to 18 digits.
    strResult &= Math.Round(mAmountXN * 100).ToString("0").PadLeft(18, "0")
    strResult &= Math.Round(mAmountEur * 100).ToString("0").PadLeft(18, "0")
    strResult &= (If(mFiller IsNot Nothing, mFiller.PadRight(32, " "), "".PadRight(32, " "))).ToString
    strResult &= vbCrLf

    Return strResult
  End Function

  ''' <summary>
  ''' Offsets from zero after CustomerData: VSAccount 178, PartDebit 193, ExtProtocole 194,
  ''' SeqDate 200, SeqTime 208, Rbr 216, PSDPtype 220, PSDIdentifier 222, PSDAlphaNetID 242,
  ''' PSDLiteral 252, PSDRemittanceInfo 372, AmountXN 512, AmountEur 530, Filler 548.
  ''' </summary>
  Public Overrides Sub Deserialize(ByVal strRecord As String)

    Dim aryFields As New List(Of String)
    ' 29 widths adding up to 580. When a field is added or resized, change Serialize the same
    ' way and shrink Filler by the same amount to keep 580.
    Dim aryFieldLengths() As Integer = {2, 4, 3, 40, 27, 1, 8, 8, 18, 18, 1, 20, 6, 2, 20, 15, 1, 6, 8, 8, 4, 2, 20, 10, 120, 140, 18, 18, 32}
    Dim intCurrentPos As Integer = 0
    Dim intLength As Integer

    ' Same short-line padding as in SBATCHIBAN_10.
    If strRecord.Length < aryFieldLengths.Sum Then
      strRecord = strRecord.PadRight(aryFieldLengths.Sum, " ")
    End If

    For Each intLength In aryFieldLengths
      aryFields.Add(strRecord.Substring(intCurrentPos, intLength))
      intCurrentPos += intLength
    Next

    ' Same leading "0" rule: an all-space numeric field reads as zero.
    mRecType = CByte("0" & aryFields(0))
    mServiceCode = CInt("0" & aryFields(1))
    mSno = CInt("0" & aryFields(2))
    mRefNumber = aryFields(3)
    mAccount = aryFields(4)
    mDCIndicator = CByte("0" & aryFields(5))
    mValEur = CLng("0" & aryFields(6))
    mAvailableDate = CLng("0" & aryFields(7))
    mAmount = CDbl("0" & aryFields(8)) / 100
    mFinalAmount = CDbl("0" & aryFields(9)) / 100
    mAmountEuroFlag = CByte("0" & aryFields(10))
    mJustification = aryFields(11)
    mJustificationCode = CLng("0" & aryFields(12))
    mRejectionCode = CByte("0" & aryFields(13))
    mCustomerData = aryFields(14)
    mVSAccount = aryFields(15)
    mPartDebit = CByte("0" & aryFields(16))
    mExtProtocole = CLng("0" & aryFields(17))
    mSeqDate = CLng("0" & aryFields(18))
    mSeqTime = CLng("0" & aryFields(19))
    mRbr = CInt("0" & aryFields(20))
    mPSDPtype = CByte("0" & aryFields(21))
    mPSDIdentifier = aryFields(22)
    mPSDAlphaNetID = CLng("0" & aryFields(23))
    mPSDLiteral = aryFields(24)
    ' Kept with its padding spaces, the full 140 characters.
    mPSDRemittanceInfo = aryFields(25)
    mAmountXN = CDbl("0" & aryFields(26)) / 100
    mAmountEur = CDbl("0" & aryFields(27)) / 100
    mFiller = aryFields(28)
  End Sub
End Class

''' <summary>
''' 30 Totals
''' </summary>
Public Class SBATCHIBAN_30
  Inherits TorroVel.Record

  ''' <summary>
  ''' RecType
  ''' Record Identifier
  ''' 30
  ''' PIC 99
  ''' </summary>
  Private mRecType As Byte
  ''' <summary>
  ''' Record Identifier
  ''' 30
  ''' </summary>
  Public Property RecType() As Byte
    Get
      Return mRecType
    End Get
    Set(ByVal value As Byte)
      mRecType = value
    End Set
  End Property

  ''' <summary>
  ''' ServiceCode
  ''' Payment Service
  ''' 3903
  ''' PIC 9999
  ''' </summary>
  Private mServiceCode As Integer
  ''' <summary>
  ''' Payment Service
  ''' 3903
  ''' </summary>
  Public Property ServiceCode() As Integer
    Get
      Return mServiceCode
    End Get
    Set(ByVal value As Integer)
      mServiceCode = value
    End Set
  End Property

  ''' <summary>
  ''' Sno
  ''' 2Record Serial Number
  ''' PIC 999
  ''' </summary>
  Private mSno As Integer
  ''' <summary>
  ''' 2Record Serial Number
  ''' </summary>
  Public Property Sno() As Integer
    Get
      Return mSno
    End Get
    Set(ByVal value As Integer)
      mSno = value
    End Set
  End Property

  ''' <summary>
  ''' Total of Records
  ''' 3
  ''' Total Records
  ''' PIC 9(10)
  ''' </summary>
  Private mTotalRecs As Long
  ''' <summary>
  ''' Total Records
  ''' </summary>
  Public Property TotalRecs() As Long
    Get
      Return mTotalRecs
    End Get
    Set(ByVal value As Long)
      mTotalRecs = value
    End Set
  End Property

  ''' <summary>
  ''' Filler
  ''' 4
  ''' Filler
  ''' PIC X(561)
  ''' </summary>
  Private mFiller As String
  ''' <summary>
  ''' Filler
  ''' </summary>
  Public Property Filler() As String
    Get
      Return mFiller
    End Get
    Set(ByVal value As String)
      mFiller = value
    End Set
  End Property

  ''' <summary>
  ''' Same length rule, reported with code SBATCHIBAN_30.
  ''' </summary>
  Public Overrides Function Validate(ByVal strRecord As String) As Boolean
    If strRecord.Length > 580 Then
      mErrorSeverity = TorroVel.ErrorSeverity.Warning
      mErrorCode = "SBATCHIBAN_30"
      mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Layout is RecType 2, ServiceCode 4, Sno 3, TotalRecs 10 and Filler 561, 580 in all.
  ''' TotalRecs must stay within 10 digits.
  ''' </summary>
  Public Overrides Function Serialize() As String
    Dim strResult As String = String.Empty

    strResult &= mRecType.ToString.PadLeft(2, "0")
    strResult &= mServiceCode.ToString.PadLeft(4, "0")
    strResult &= mSno.ToString.PadLeft(3, "0")
    strResult &= mTotalRecs.ToString.PadLeft(10, "0")
    strResult &= If(mFiller IsNot Nothing, mFiller.PadRight(561, " "), "".PadRight(561, " "))
    strResult &= vbCrLf

    Return strResult
  End Function

  Public Overrides Sub Deserialize(ByVal strRecord As String)

    Dim aryFields As New List(Of String)
    ' Widths sum to 580; TotalRecs starts at offset 9 and Filler at 19.
    Dim aryFieldLengths() As Integer = {2, 4, 3, 10, 561}
    Dim intCurrentPos As Integer = 0
    Dim intLength As Integer

    If strRecord.Length < aryFieldLengths.Sum Then
      strRecord = strRecord.PadRight(aryFieldLengths.Sum, " ")
    End If

    For Each intLength In aryFieldLengths
      aryFields.Add(strRecord.Substring(intCurrentPos, intLength))
      intCurrentPos += intLength
    Next

    mRecType = CByte("0" & aryFields(0))
    mServiceCode = CInt("0" & aryFields(1))
    mSno = CInt("0" & aryFields(2))
    mTotalRecs = CLng("0" & aryFields(3))
    mFiller = aryFields(4)
  End Sub

End Class

''' <summary>
''' 31 Totals
''' </summary>
Public Class SBATCHIBAN_31
  Inherits TorroVel.Record

  ''' <summary>
  ''' RecType
  ''' Record Identifier
  ''' 31
  ''' PIC 99
  ''' </summary>
  Private mRecType As Byte
  ''' <summary>
  ''' Record Identifier
  ''' 31
  ''' </summary>
  Public Property RecType() As Byte
    Get
      Return mRecType
    End Get
    Set(ByVal value As Byte)
      mRecType = value
    End Set
  End Property

  ''' <summary>
  ''' ServiceCode
  ''' Payment Service
  ''' 3903
  ''' PIC 9999
  ''' </summary>
  Private mServiceCode As Integer
  ''' <summary>
  ''' Payment Service
  ''' 3903
  ''' </summary>
  Public Property ServiceCode() As Integer
    Get
      Return mServiceCode
    End Get
    Set(ByVal value As Integer)
      mServiceCode = value
    End Set
  End Property

  ''' <summary>
  ''' Total of Records
  ''' 3
  ''' Total Records
  ''' PIC 9(10)
  ''' </summary>
  Private mTotalRecs As Long
  ''' <summary>
  ''' Total Records
  ''' </summary>
  Public Property TotalRecs() As Long
    Get
      Return mTotalRecs
    End Get
    Set(ByVal value As Long)
      mTotalRecs = value
    End Set
  End Property

  ''' <summary>
  ''' Filler
  ''' 4
  ''' Filler
  ''' PIC X(564)
  ''' </summary>
  Private mFiller As String
  ''' <summary>
  ''' Filler
  ''' </summary>
  Public Property Filler() As String
    Get
      Return mFiller
    End Get
    Set(ByVal value As String)
      mFiller = value
    End Set
  End Property

  ''' <summary>
  ''' Same length rule, reported with code SBATCHIBAN_31.
  ''' </summary>
  Public Overrides Function Validate(ByVal strRecord As String) As Boolean
    If strRecord.Length > 580 Then
      mErrorSeverity = TorroVel.ErrorSeverity.Warning
      mErrorCode = "SBATCHIBAN_31"
      mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Unlike SBATCHIBAN_30 there is no Sno, so Filler is 564 to keep 580: 2 + 4 + 10 + 564.
  ''' </summary>
  Public Overrides Function Serialize() As String
    Dim strResult As String = String.Empty

    strResult &= mRecType.ToString.PadLeft(2, "0")
    strResult &= mServiceCode.ToString.PadLeft(4, "0")
    strResult &= mTotalRecs.ToString.PadLeft(10, "0")
    strResult &= If(mFiller IsNot Nothing, mFiller.PadRight(564, " "), "".PadRight(564, " "))
    strResult &= vbCrLf

    Return strResult
  End Function

  Public Overrides Sub Deserialize(ByVal strRecord As String)

    Dim aryFields As New List(Of String)
    ' Widths sum to 580; TotalRecs starts at offset 6 and Filler at 16.
    Dim aryFieldLengths() As Integer = {2, 4, 10, 564}
    Dim intCurrentPos As Integer = 0
    Dim intLength As Integer

    If strRecord.Length < aryFieldLengths.Sum Then
      strRecord = strRecord.PadRight(aryFieldLengths.Sum, " ")
    End If

    For Each intLength In aryFieldLengths
      aryFields.Add(strRecord.Substring(intCurrentPos, intLength))
      intCurrentPos += intLength
    Next

    mRecType = CByte("0" & aryFields(0))
    mServiceCode = CInt("0" & aryFields(1))
    mTotalRecs = CLng("0" & aryFields(2))
    mFiller = aryFields(3)
  End Sub

End Class
