''' <summary>
''' File trailer of the domestic format. It has no batch number, so TotalRecs starts at offset 6.
''' </summary>
Public Class SBATCH_31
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

    Private mTotalRecs As Long
    Public Property TotalRecs() As Long
        Get
            Return mTotalRecs
        End Get
        Set(ByVal value As Long)
            mTotalRecs = value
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
    ''' Same length rule as the batch trailer, differing only in the error code. The check runs on
    ''' the bare line, not on Serialize output with its newline.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean

        If strRecord.Length > 210 Then
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "SBATCH_31"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True

    End Function

    Public Overrides Function Serialize() As String
        Dim strRecord As String = String.Empty

        strRecord &= mRecType.ToString.PadLeft(2, "0")
        strRecord &= mServiceCode.ToString.PadLeft(4, "0")
        ' TotalRecs directly follows ServiceCode here. A value over ten digits widens the line
        ' past 210, since PadLeft does not cut.
        strRecord &= mTotalRecs.ToString.PadLeft(10, "0")
        ' 194 characters of filler bring the line to 210.
        strRecord &= If(mFiller Is Nothing, New String(" ", 194), mFiller.PadRight(194, " "))

        ' vbNewLine adds a carriage return and line feed, so the returned string is 212 characters
        ' when every value fits its field.
        strRecord &= vbNewLine

        Return strRecord
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)

        Dim arrRecordAsFields As New List(Of String)
        ' 2 + 4 + 10 + 194 = 210. A short line is padded, so its blank numeric fields read as
        ' zero.
        Dim arrFieldLengths() As Integer = {2, 4, 10, 194}
        Dim iCurrentPos As Integer = 0

        If strRecord.Length < arrFieldLengths.Sum Then
            strRecord = strRecord.PadRight(arrFieldLengths.Sum, " ")
        End If

        ' Slices RecType 0–1, ServiceCode 2–5, TotalRecs 6–15 and filler 16–209, and anything past
        ' 210 is dropped. For example, the 16-character line "3100010000000042" is padded to 210
        ' and gives RecType 31, ServiceCode 1, TotalRecs 42 and a filler of 194 spaces.
        For Each iLength As Integer In arrFieldLengths
            arrRecordAsFields.Add(strRecord.Substring(iCurrentPos, iLength))
            iCurrentPos += iLength
        Next

        ' Each conversion throws on non-digit text. Four digits fit in Integer and ten digits fit
        ' in Long, so in-range fields convert without overflow.
        mRecType = CByte("0" + arrRecordAsFields(0))
        mServiceCode = CInt("0" + arrRecordAsFields(1))
        mTotalRecs = CLng("0" + arrRecordAsFields(2))
        mFiller = arrRecordAsFields(3)

    End Sub
End Class
