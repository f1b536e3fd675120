''' <summary>
''' Transaction line under a 01 header. Its field widths sum to 210.
''' </summary>
Public Class SBATCH_10
    Inherits Record

    Private mRecType As Byte                   'Customer Record Type. Constant value "10"- 2 Pos. | Starting Position: 1
    Private mServiceCode As Integer            'Service Code- 4 Pos. | Starting Position: 3
    Private mSno As Integer                    'Serial number of transactions in a session-N3 3 Pos. | Starting Position: 7
    Private mRef As String                     'Reference Number- AN40 40 Pos. | Starting Position: 10
    Private mAccount As String                 'Account#- AN- An15 15 Pos. | Starting Position: 50
    Private mDCIndicator As Byte               'Debit/Credit Indicator- N1 1 Pos. | Starting Position: 65
    Private mValEur As Long                    'Value Date in Serial Number Commencing from 01/01/1900-N8 8 Pos. | Starting Position: 66
    Private mAvailableDate As Long             'Available Date in Serial Number Commencing from 01/01/1900-N8 8 Pos. | Starting Position: 74
    Private mAmount As Double                  'Amount N18 18 Pos. | Starting Position: 82
    Private mFinalAmount As Double             'Final Amount- N18 18 Pos. | Starting Position: 100
    Private mAmountEuroFlag As Byte            'Amount Euro Flag. 0-Amount is in Local Currency | 1-Amount in Euro. Origin amount in Drc is EUR- N1 1 Pos. | Starting Position: 118
    Private mJustification As String           'Transaction Justification Level- AN20 20 Pos. | Starting Position: 119
    Private mJustificationCode As Long         'Transaction Justification Code - N6 6 Pos. | Starting Position: 139
    Private mRejectionCode As Byte             'Transaction Rejection Code- N2 2 Pos. | Starting Position: 145
    Private mCustomerData As String            'Student Name - AN20 20 Pos. | Starting Position: 147
    Private mFiller As String                  'Spare-AN44 44 Pos. | Starting Position: 167

    Private mSB_20 As New List(Of SBATCH_20)
    Private mSB_30 As New SBATCH_30

#Region "Properties"
    Public Property RecType() As Byte
        Get
            Return mRecType
        End Get
        Set(Value As Byte)
            mRecType = Value
        End Set
    End Property

    Public Property ServiceCode() As Integer
        Get
            Return mServiceCode
        End Get
        Set(Value As Integer)
            mServiceCode = Value
        End Set
    End Property

    Public Property Sno() As Integer
        Get
            Return mSno
        End Get
        Set(Value As Integer)
            mSno = Value
        End Set
    End Property

    Public Property Ref() As String
        Get
            Return mRef
        End Get
        Set(Value As String)
            mRef = Value
        End Set
    End Property

    Public Property Account() As String
        Get
            Return mAccount
        End Get
        Set(Value As String)
            mAccount = Value
        End Set
    End Property

    Public Property DCIndicator() As Byte
        Get
            Return mDCIndicator
        End Get
        Set(Value As Byte)
            mDCIndicator = Value
        End Set
    End Property

    Public Property ValEur() As Long
        Get
            Return mValEur
        End Get
        Set(Value As Long)
            mValEur = Value
        End Set
    End Property

    Public Property AvailableDate() As Long
        Get
            Return mAvailableDate
        End Get
        Set(Value As Long)
            mAvailableDate = Value
        End Set
    End Property

    Public Property Amount() As Double
        Get
            Return mAmount
        End Get
        Set(Value As Double)
            mAmount = Value
        End Set
    End Property

    Public Property FinalAmount() As Double
        Get
            Return mFinalAmount
        End Get
        Set(Value As Double)
            mFinalAmount = Value
        End Set
    End Property

    Public Property AmountEuroFlag() As Byte
        Get
            Return mAmountEuroFlag
        End Get
        Set(Value As Byte)
            mAmountEuroFlag = Value
        End Set
    End Property

    Public Property Justification() As String
        Get
            Return mJustification
        End Get
        Set(Value As String)
            mJustification = Value
        End Set
    End Property

    Public Property JustificationCode() As Long
        Get
            Return mJustificationCode
        End Get
        Set(Value As Long)
            mJustificationCode = Value
        End Set
    End Property

    Public Property RejectionCode() As Byte
        Get
            Return mRejectionCode
        End Get
        Set(Value As Byte)
            mRejectionCode = Value
        End Set
    End Property

    Public Property CustomerData() As String
        Get
            Return mCustomerData
        End Get
        Set(Value As String)
            mCustomerData = Value
        End Set
    End Property

    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(Value As String)
            mFiller = Value
        End Set
    End Property

    Public Property SB_20() As List(Of SBATCH_20)
        Get
            Return mSB_20
        End Get
        Set(value As List(Of SBATCH_20))
            mSB_20 = value
        End Set
    End Property

    Public Property SB_30() As SBATCH_30
        Get
            Return mSB_30
        End Get
        Set(value As SBATCH_30)
            mSB_30 = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' A line longer than 210 is rejected. An account that fails ValidateLocalAccount is replaced
    ''' by 15 zeros, and the method still returns True. ProcessFile then keeps the record and calls
    ''' HandleRecordError only on False.
    ''' </summary>
    Public Overrides Function Validate(strRecord As String) As Boolean
        'Έλεγχος ορίων
        If strRecord.Length > 210 Then
            'SBATCH: Πάει να αποτραπεί από το stack loading
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "SBATCH_10"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        'Έλεγχος lookup πεδίου: Λογαριασμός πρέπει να περνάει ελληνικό αλγόριθμο
        If Not Utils.Validation.ValidateLocalAccount(mAccount) Then
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "SBATCH_10"
            mErrorDescription = "Η εγγραφή μετατράπηκε με μηδενισμό του λογαριασμού, διότι ο λογαριασμός '" & mAccount & "' δεν είναι έγκυρος."
            ' The description is built before zeroing, so it quotes the account as it was read.
            mAccount = New String("0", 15)
            Return True
        End If

        Return True
    End Function

    Public Overrides Function Serialize() As String
        Dim strOutput As String = String.Empty

        strOutput += mRecType.ToString.PadLeft(2, "0")
        strOutput += mServiceCode.ToString.PadLeft(4, "0")
        strOutput += mSno.ToString.PadLeft(3, "0")
        strOutput += (If(mRef IsNot Nothing, mRef.PadRight(40, " "), New String(" ", 40))).ToString
        strOutput += (If(mAccount IsNot Nothing, mAccount.PadRight(15, " "), New String(" ", 15))).ToString
        strOutput += mDCIndicator.ToString.PadLeft(1, "0")
        strOutput += mValEur.ToString.PadLeft(8, "0")
        strOutput += mAvailableDate.ToString.PadLeft(8, "0")
        ' Amounts are held in currency units and written in hundredths. For example, 12.5 becomes
        ' 1250, padded to "000000000000001250".
        strOutput += Math.Round(mAmount * 100).ToString("0").PadLeft(18, "0")
        strOutput += Math.Round(mFinalAmount * 100).ToString("0").PadLeft(18, "0")
        strOutput += mAmountEuroFlag.ToString.PadLeft(1, "0")
        strOutput += (If(mJustification IsNot Nothing, mJustification.PadRight(20, " "), New String(" ", 20))).ToString
        strOutput += mJustificationCode.ToString.PadLeft(6, "0")
        strOutput += mRejectionCode.ToString.PadLeft(2, "0")
        strOutput += (If(mCustomerData IsNot Nothing, mCustomerData.PadRight(20, " "), New String(" ", 20))).ToString
        strOutput += (If(mFiller IsNot Nothing, mFiller.PadRight(44, " "), New String(" ", 44))).ToString

        strOutput += vbCrLf

        Return strOutput
    End Function

    Public Overrides Sub Deserialize(strRecord As String)
        Dim lstColumns As New List(Of String)

        'Keep track of the starting point
        Dim startPos As Integer = 0

        'Global σταθερές
        Dim arrFieldLengths() As Integer = New Integer() _
            {2, 4, 3, 40, 15, 1, 8, 8, 18, 18, 1, 20, 6, 2, 20, 44}

        'Φροντίζουμε να έχει το μήκος που πρέπει, ελαχιστοποιώντας το πρόβλημα.
        If strRecord.Length < arrFieldLengths.Sum Then strRecord = strRecord.PadRight(arrFieldLengths.Sum, " ")

        'Γεμίζουμε την lstColumns με τα δικά μας substrings, χωρισμένα βάσει startPos και iLength
        For Each Value As Integer In arrFieldLengths
            lstColumns.Add(strRecord.Substring(startPos, Value))
            startPos += Value
        Next

        'Υλοποίηση
        mRecType = "0" & lstColumns(0)
        mServiceCode = "0" & lstColumns(1)
        mSno = "0" & lstColumns(2)
        mRef = lstColumns(3)
        ' The account is kept as its raw 15 characters, trailing spaces included, and Validate
        ' checks this exact text.
        mAccount = lstColumns(4)
        mDCIndicator = "0" & lstColumns(5)
        mValEur = "0" & lstColumns(6)
        mAvailableDate = "0" & lstColumns(7)
        ' This reverses Serialize: "0" & "000000000000001250" converts to 1250, and dividing by
        ' 100 gives 12.5.
        mAmount = ("0" & lstColumns(8)) / 100
        mFinalAmount = ("0" & lstColumns(9)) / 100
        mAmountEuroFlag = "0" & lstColumns(10)
        mJustification = lstColumns(11)
        mJustificationCode = "0" & lstColumns(12)
        mRejectionCode = "0" & lstColumns(13)
        mCustomerData = lstColumns(14)
        mFiller = lstColumns(15)
    End Sub
End Class
