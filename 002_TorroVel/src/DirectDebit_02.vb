''' <summary>
''' Holds the trailer record, with the record total and amount total in a fixed-width line of 100
''' characters that Deserialize parses, Validate length-checks and Serialize rebuilds.
''' </summary>
Public Class DirectDebit_02 : Inherits Record

    Private mRecType As Byte
    Public Property RecType As Byte
        Get
            Return mRecType
        End Get
        Set(value As Byte)
            mRecType = value
        End Set
    End Property
    Private mTotalRecords As Long
    Public Property TotalRecords As Long
        Get
            Return mTotalRecords
        End Get
        Set(value As Long)
            mTotalRecords = value
        End Set
    End Property
    Private mTotalAmount As Double
    Public Property TotalAmount As Double
        Get
            Return mTotalAmount
        End Get
        Set(value As Double)
            mTotalAmount = value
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
        ' As with the header, only a line longer than 100 characters fails, because shorter ones
        ' are padded by Deserialize first.
        If strRecord.Length > 100 Then
            MyBase.mErrorSeverity = ErrorSeverity.Warning
            MyBase.mErrorCode = "DirectDebit_02"
            MyBase.mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If
        Return True
    End Function
    Public Overrides Function Serialize() As String
        Dim strOutput As String = String.Empty

        strOutput += mRecType.ToString.PadLeft(1, "0")
        strOutput += mTotalRecords.ToString.PadLeft(5, "0")
        ' The amount is written as whole cents. 123.45 * 100 can come out as 12344.999…, and
        ' Math.Round turns it into 12345, giving "000000012345". Exact halves round to the even
        ' value.
        strOutput += Math.Round(mTotalAmount * 100).ToString("0").PadLeft(12, "0")
        strOutput += mFiller.PadRight(82, " ")
        strOutput += vbCrLf
        Return strOutput

    End Function
    Public Overrides Sub Deserialize(ByVal strRecord As String)
        'Parse fields into a temporary parse array
        Dim strParse As New List(Of String)

        Dim intStartIndex As Integer = 0
        Dim intFieldIndex As Integer
        ' The widths add up to 100, matching Serialize: type 1, record total 5, amount 12, filler
        ' 82.
        Dim intFieldLength() As Integer = {1, 5, 12, 82}

        If strRecord.Length < intFieldLength.Sum Then strRecord = strRecord.PadRight(intFieldLength.Sum, " ")

        For Each fld In intFieldLength
            intFieldIndex = fld
            strParse.Add(strRecord.Substring(intStartIndex, intFieldIndex))
            intStartIndex += intFieldIndex
        Next

        mRecType = CType("0" & strParse(0), Byte)
        mTotalRecords = CType("0" & strParse(1), Long)
        ' The 12-character field is read as cents, so "000000012345" becomes 123.45.
        mTotalAmount = CType("0" & strParse(2), Double) / 100
        mFiller = strParse(3)

    End Sub
End Class
