''' <summary>
''' Holds the 01 header line of the IBAN batch layout, a fixed-width record of 580 characters:
''' 2-digit record type, 4-digit service code, 8-digit file date and 566-character filler.
''' Deserialize pads a line and slices it into these fields. Serialize rebuilds the line,
''' zero-padding numbers on the left, space-padding the filler on the right and ending with a line
''' break. Each instance also owns the 10 records and the closing 31 record of its group, which the
''' file reader attaches.
''' </summary>
Public Class SBATCHIBAN_01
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

    Private mFileDate As Long
    Public Property FileDate() As Long
        Get
            Return mFileDate
        End Get
        Set(ByVal value As Long)
            mFileDate = value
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
    ''' Starts empty, so the reader can append 10 records without creating the list first.
    ''' </summary>
    Private mSB_10 As New List(Of SBATCHIBAN_10)
    Public Property SB_10() As List(Of SBATCHIBAN_10)
        Get
            Return mSB_10
        End Get
        Set(ByVal value As List(Of SBATCHIBAN_10))
            mSB_10 = value
        End Set
    End Property

    ''' <summary>
    ''' Created up front, so a group with no 31 line still has a 31 object to serialize.
    ''' </summary>
    Private mSB_31 As New SBATCHIBAN_31
    Public Property SB_31() As SBATCHIBAN_31
        Get
            Return mSB_31
        End Get
        Set(ByVal value As SBATCHIBAN_31)
            mSB_31 = value
        End Set
    End Property

    Public Overrides Function Validate(ByVal strRecord As String) As Boolean

        ' Only over-long lines fail; shorter ones pass because Deserialize pads them to 580.
        If strRecord.Length > 580 Then
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "SBATCHIBAN_01"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True

    End Function

    Public Overrides Function Serialize() As String
        Dim strRecord As String = String.Empty

        strRecord &= mRecType.ToString.PadLeft(2, "0")
        ' PadLeft never truncates: ServiceCode 42 becomes "0042", but a value over four digits
        ' lengthens the line and shifts every later field.
        strRecord &= mServiceCode.ToString.PadLeft(4, "0")
        strRecord &= mFileDate.ToString.PadLeft(8, "0")
        strRecord &= If(mFiller Is Nothing, New String(" ", 566), mFiller.PadRight(566, " "))

        strRecord &= vbNewLine

        Return strRecord
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)

        Dim arrRecordAsFields As New List(Of String)
        Dim arrFieldLengths() As Integer = {2, 4, 8, 566}
        Dim iCurrentPos As Integer = 0

        If strRecord.Length < arrFieldLengths.Sum Then
            strRecord = strRecord.PadRight(arrFieldLengths.Sum, " ")
        End If

        For Each iLength As Integer In arrFieldLengths
            arrRecordAsFields.Add(strRecord.Substring(iCurrentPos, iLength))
            iCurrentPos += iLength
        Next

        mRecType = CByte("0" + arrRecordAsFields(0))
        mServiceCode = CInt("0" + arrRecordAsFields(1))
        mFileDate = CLng("0" + arrRecordAsFields(2))
        mFiller = arrRecordAsFields(3)

    End Sub

End Class
