''' <summary>
''' Holds one 80-character debit group line. Deserialize cuts it into nine fixed-width fields, and
''' Serialize writes them back in the same order and widths with a trailing vbNewLine. The debit
''' total is stored as a Double in currency units but written as whole hundredths, so the two
''' methods scale by 100 in opposite directions. The EVRIVIK_02 list is created empty with the
''' object, and Validate, Serialize and Deserialize all leave it untouched, so its lines have to be
''' written separately.
''' </summary>
Public Class EVRIVIK_01
    Inherits Record

    Private mRecType As Byte
    Private mGroupIncNum As Integer
    Private mTapeType As Byte
    Private mDebitAccount As String
    Private mDebitDate As Long
    Private mTotalCreditAccounts As Integer
    Private mTotalDebitAmount As Double
    Private mFiller1 As String
    Private mDebitDate8 As Long
    Private mEVRIVIK_02 As List(Of EVRIVIK_02) = New List(Of EVRIVIK_02)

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

    Public Property TapeType As Byte
        Get
            Return mTapeType
        End Get
        Set(value As Byte)
            mTapeType = value
        End Set
    End Property

    Public Property DebitAccount As String
        Get
            Return mDebitAccount
        End Get
        Set(value As String)
            mDebitAccount = value
        End Set
    End Property

    Public Property DebitDate As Long
        Get
            Return mDebitDate
        End Get
        Set(value As Long)
            mDebitDate = value
        End Set
    End Property

    Public Property TotalCreditAccounts As Integer
        Get
            Return mTotalCreditAccounts
        End Get
        Set(value As Integer)
            mTotalCreditAccounts = value
        End Set
    End Property

    Public Property TotalDebitAmount As Double
        Get
            Return mTotalDebitAmount
        End Get
        Set(value As Double)
            mTotalDebitAmount = value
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

    Public Property DebitDate8 As Long
        Get
            Return mDebitDate8
        End Get
        Set(value As Long)
            mDebitDate8 = value
        End Set
    End Property

    Public Property EVRIVIK_02 As List(Of EVRIVIK_02)
        Get
            Return mEVRIVIK_02
        End Get
        Set(value As List(Of EVRIVIK_02))
            mEVRIVIK_02 = value
        End Set
    End Property

    ''' <summary>
    ''' Too long a record is reported as a warning here, not as a record error as in EVRIVIK_00.
    ''' </summary>
    Public Overrides Function Validate(strRecord As String) As Boolean
        If (strRecord.Length > 80) Then
            ' Prepare Error Report and Exit
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "EVRIVIK01"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function Serialize() As String
        Dim strEVRIVIK_01 As String = String.Empty

        strEVRIVIK_01 &= mRecType.ToString.PadLeft(1, "0")
        strEVRIVIK_01 &= mGroupIncNum.ToString.PadLeft(3, "0")
        strEVRIVIK_01 &= mTapeType.ToString.PadLeft(2, "0")
        ' The account is text left-padded with zeros, so "12345" becomes "000000000012345";
        ' Deserialize keeps those zeros in the string.
        strEVRIVIK_01 &= mDebitAccount.PadLeft(15, "0")
        strEVRIVIK_01 &= mDebitDate.ToString.PadLeft(6, "0")
        strEVRIVIK_01 &= mTotalCreditAccounts.ToString.PadLeft(5, "0")
        ' The amount is written in hundredths: 1234.5 becomes 123450, zero-padded to 13 digits as
        ' "0000000123450". Math.Round uses banker's rounding by default, so an exact
        ' half-hundredth goes to the even value.
        strEVRIVIK_01 &= Math.Round(mTotalDebitAmount * 100).ToString("0").PadLeft(13, "0")
        ' The filler is right-aligned in 27 characters by leading spaces.
        strEVRIVIK_01 &= mFiller1.PadLeft(27, " ")
        strEVRIVIK_01 &= mDebitDate8.ToString.PadLeft(8, "0")
        strEVRIVIK_01 &= vbNewLine

        Return strEVRIVIK_01
    End Function

    Public Overrides Sub Deserialize(strRecord As String)
        Dim lstTmp As New List(Of String)
        Dim len As Integer() = {1, 3, 2, 15, 6, 5, 13, 27, 8}
        '  RecType, GroupIncNum, TapeType, DebitAccount, DebitDate,
        '  TotalCreditAccounts, TotalDebitAmount, Filler1, DebitDate8,
        Dim intPos = 0
        ' Padding a short line to 80 characters keeps every slice in range; anything past 80 is
        ' ignored.
        If strRecord.Length < len.Sum Then strRecord = strRecord.PadRight(len.Sum, " ")

        For Each i In len
            lstTmp.Add(strRecord.Substring(intPos, i))
            intPos += i
        Next

        mRecType = "0" & lstTmp(0)
        mGroupIncNum = "0" & lstTmp(1)
        mTapeType = "0" & lstTmp(2)
        mDebitAccount = lstTmp(3)
        mDebitDate = "0" & lstTmp(4)
        mTotalCreditAccounts = "0" & lstTmp(5)
        ' The 13-digit slice is converted implicitly and divided by 100, so "0000000123450" reads
        ' back as 1234.5.
        mTotalDebitAmount = lstTmp(6) / 100
        mFiller1 = lstTmp(7)
        ' Both date fields are read as plain numbers, so leading zeros in the six- or eight-digit
        ' slices are lost here and restored by zero-padding in Serialize.
        mDebitDate8 = "0" & lstTmp(8)

    End Sub

End Class
