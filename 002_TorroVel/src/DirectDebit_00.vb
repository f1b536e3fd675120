''' <summary>
''' Holds the header record of the direct debit file, laid out as a fixed-width line of 100
''' characters. Deserialize cuts the line into eleven fields using the width table, Validate then
''' checks the line length and the parsed company account, and Serialize writes the fields back in
''' the same order and widths with a trailing CRLF. Numeric fields are stored as numbers, so leading
''' zeros are lost on reading and restored by PadLeft on writing.
''' </summary>
Public Class DirectDebit_00 : Inherits Record

    Private mRecType As Byte
    Public Property RecType As Byte
        Get
            Return mRecType
        End Get
        Set(value As Byte)
            mRecType = value
        End Set
    End Property
    Private mTapeNum As Long
    Public Property TapeNum As Long
        Get
            Return mTapeNum
        End Get
        Set(value As Long)
            mTapeNum = value
        End Set
    End Property
    Private mCreationDate As Long
    Public Property CreationDate As Long
        Get
            Return mCreationDate
        End Get
        Set(value As Long)
            mCreationDate = value
        End Set
    End Property
    Private mCompanyCode As Byte
    Public Property CompanyCode As Byte
        Get
            Return mCompanyCode
        End Get
        Set(value As Byte)
            mCompanyCode = value
        End Set
    End Property
    Private mCompanyName As String
    Public Property CompanyName As String
        Get
            Return mCompanyName
        End Get
        Set(value As String)
            mCompanyName = value
        End Set
    End Property
    Private mBankCode As Byte
    Public Property BankCode As Byte
        Get
            Return mBankCode
        End Get
        Set(value As Byte)
            mBankCode = value
        End Set
    End Property
    Private mBankName As String
    Public Property BankName As String
        Get
            Return mBankName
        End Get
        Set(value As String)
            mBankName = value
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
    Private mDebitDate As Long
    Public Property DebitDate As Long
        Get
            Return mDebitDate
        End Get
        Set(value As Long)
            mDebitDate = value
        End Set
    End Property
    Private mISOCurrency As String
    Public Property ISOCurrency As String
        Get
            Return mISOCurrency
        End Get
        Set(value As String)
            mISOCurrency = value
        End Set
    End Property
    Private mFiller As String
    Public Property Filler As String
        Get
            Return mFiller
        End Get
        Set(value As String)
            mFiller = value
        End Set
    End Property

    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        ' Only overlong lines fail, because Deserialize has already padded short lines with
        ' spaces. Returning False with Warning severity makes ProcessFile hand the record to
        ' HandleRecordError.
        If strRecord.Length > 100 Then
            MyBase.mErrorSeverity = ErrorSeverity.Warning
            MyBase.mErrorCode = "DirectDebit_00"
            MyBase.mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        ' Relies on Deserialize having filled mCompanyAccount. An invalid account is replaced by
        ' fifteen zeros and the method still returns True, so the header is kept while the Warning
        ' description stays set.
        If Not Utils.Validation.ValidateLocalAccount(mCompanyAccount) Then
            MyBase.mErrorSeverity = ErrorSeverity.Warning
            MyBase.mErrorCode = "DirectDebit_00"
            MyBase.mErrorDescription = "Η εγγραφή μετατράπηκε με μηδενισμό του λογαριασμού, διότι ο λογαριασμός '" & Me.mCompanyAccount & "' δεν είναι έγκυρος."
            Me.mCompanyAccount = StrDup(15, "0")
        End If

        Return True

    End Function
    Public Overrides Function Serialize() As String
        Dim strOutput As String = String.Empty

        ' Example: TapeNum 42 becomes "0000042". PadLeft and PadRight never cut a value, so one
        ' longer than its width, such as a 25-character CompanyName, makes the line longer than
        ' 100 and shifts every later field.
        strOutput += mRecType.ToString.PadLeft(1, "0")
        strOutput += mTapeNum.ToString.PadLeft(7, "0")
        strOutput += mCreationDate.ToString.PadLeft(8, "0")
        strOutput += mCompanyCode.ToString.PadLeft(2, "0")
        strOutput += mCompanyName.PadRight(20, " ")
        strOutput += mBankCode.ToString.PadLeft(2, "0")
        strOutput += mBankName.PadRight(20, " ")
        strOutput += mCompanyAccount.PadLeft(15, "0")
        strOutput += mDebitDate.ToString.PadLeft(8, "0")
        strOutput += mISOCurrency.ToString.PadRight(3, " ")
        strOutput += mFiller.PadRight(14, " ")

        strOutput += vbCrLf

        Return strOutput

    End Function
    Public Overrides Sub Deserialize(ByVal strRecord As String)
        'Parse fields into a temporary parse array
        Dim strParse As New List(Of String)

        Dim intStartIndex As Integer = 0
        Dim intFieldIndex As Integer
        ' The widths add up to 100 and match the order and widths used by Serialize.
        Dim intFieldLength() As Integer = {1, 7, 8, 2, 20, 2, 20, 15, 8, 3, 14}

        ' Padding short lines guarantees every Substring call below stays in range. Characters
        ' past position 100 are never read.
        If strRecord.Length < intFieldLength.Sum Then strRecord = strRecord.PadRight(intFieldLength.Sum, " ")

        For Each fld In intFieldLength
            intFieldIndex = fld
            strParse.Add(strRecord.Substring(intStartIndex, intFieldIndex))
            intStartIndex += intFieldIndex
        Next

        ' The "0" prefix lets a field of spaces be read as zero. Any non-digit text makes the
        ' conversion throw, and ProcessFile's Catch reports that as a critical error.
        mRecType = CType("0" & strParse(0), Byte)
        mTapeNum = CType("0" & strParse(1), Long)
        mCreationDate = CType("0" & strParse(2), Long)
        mCompanyCode = CType("0" & strParse(3), Byte)
        mCompanyName = strParse(4)
        mBankCode = CType("0" & strParse(5), Byte)
        mBankName = strParse(6)
        ' Text fields keep their padding spaces. The Pain008 grouping trims CompanyAccount, but
        ' Validate checks it untrimmed.
        mCompanyAccount = strParse(7)
        mDebitDate = CType("0" & strParse(8), Long)
        mISOCurrency = strParse(9)
        mFiller = strParse(10)


    End Sub
End Class
