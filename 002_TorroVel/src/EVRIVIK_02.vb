''' <summary>
''' Holds one 80-character credit line with nine fixed-width fields. Deserialize reads it through a
''' table of widths, and Serialize writes it back in the same order with a trailing vbNewLine. The
''' credit amount is kept in currency units and written as whole hundredths in ten digits, while the
''' credit account is zero-padded text rather than a number. Validate only flags lines over 80
''' characters, as a warning through the inherited error fields.
''' </summary>
Public Class EVRIVIK_02
    Inherits Record

    Private mRecType As Byte
    Private mGroupIncNum As Integer
    Private mRecordIncNum As Long
    Private mCreditAccount As String
    Private mCreditAmount As Double
    Private mReasonIndicator As Byte
    Private mFiller1 As String
    Private mReason As String
    Private mFiller2 As String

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

    Public Property RecordIncNum As Long
        Get
            Return mRecordIncNum
        End Get
        Set(value As Long)
            mRecordIncNum = value
        End Set
    End Property

    Public Property CreditAccount As String
        Get
            Return mCreditAccount
        End Get
        Set(value As String)
            mCreditAccount = value
        End Set
    End Property

    Public Property CreditAmount As Double
        Get
            Return mCreditAmount
        End Get
        Set(value As Double)
            mCreditAmount = value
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

    Public Property Filler1 As String
        Get
            Return mFiller1
        End Get
        Set(value As String)
            mFiller1 = value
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

    Public Property Filler2 As String
        Get
            Return mFiller2
        End Get
        Set(value As String)
            mFiller2 = value
        End Set
    End Property


    Public Overrides Function Validate(strRecord As String) As Boolean
        ' Lines under 80 characters pass and are space-padded in Deserialize, so only excess
        ' length is reported.
        If (strRecord.Length > 80) Then
            ' Prepare Error Report and Exit
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "EVRIVIK02"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function Serialize() As String
        Dim strEVRIVIK_02 As String = String.Empty

        strEVRIVIK_02 &= mRecType.ToString.PadLeft(1, "0")
        strEVRIVIK_02 &= mGroupIncNum.ToString.PadLeft(3, "0")
        strEVRIVIK_02 &= mRecordIncNum.ToString.PadLeft(5, "0")
        ' The account is text, left-padded with zeros to 15 characters; a longer account is kept
        ' whole and pushes the later fields to the right.
        strEVRIVIK_02 &= mCreditAccount.PadLeft(15, "0")
        ' The amount is scaled to hundredths and rounded: 250.75 gives 25075, written as
        ' "0000025075".
        strEVRIVIK_02 &= Math.Round(mCreditAmount * 100).ToString("0").PadLeft(10, "0")
        strEVRIVIK_02 &= mReasonIndicator.ToString.PadLeft(1, "0")
        ' ToString on a String returns the same text, and an empty filler becomes a single space.
        strEVRIVIK_02 &= mFiller1.ToString.PadLeft(1, " ")
        strEVRIVIK_02 &= mReason.PadRight(20, " ")
        strEVRIVIK_02 &= mFiller2.ToString.PadLeft(24, " ")
        strEVRIVIK_02 &= vbNewLine

        Return strEVRIVIK_02
    End Function

    Public Overrides Sub Deserialize(strRecord As String)
        Dim lstTmp As New List(Of String)
        ' The widths add up to 80: 1+3+5+15+10+1+1+20+24.
        Dim len As Integer() = {1, 3, 5, 15, 10, 1, 1, 20, 24}
        '  RecType, GroupIncNum, RecordIncNum, CreditAccount, CreditAmount,
        '  ReasonIndicator, Filler1, Reason, Filler2

        Dim intPos = 0
        If strRecord.Length < len.Sum Then strRecord = strRecord.PadRight(len.Sum, " ")

        For Each i In len
            lstTmp.Add(strRecord.Substring(intPos, i))
            intPos += i
        Next

        mRecType = "0" & lstTmp(0)
        mGroupIncNum = "0" & lstTmp(1)
        ' The five-digit counter is read through the "0" prefix, so "00007" gives 7, and Serialize
        ' restores the zeros.
        mRecordIncNum = "0" & lstTmp(2)
        mCreditAccount = lstTmp(3)
        ' The ten-digit slice divided by 100 gives the amount back, so "0000025075" becomes
        ' 250.75.
        mCreditAmount = lstTmp(4) / 100
        mReasonIndicator = "0" & lstTmp(5)
        mFiller1 = lstTmp(6)
        mReason = lstTmp(7)
        mFiller2 = lstTmp(8)

    End Sub

End Class
