Option Explicit On
Option Strict On


''' <summary>
''' Trailer record: record count and total amount, 4 fields totalling 400 characters.
''' </summary>
Public Class DirectDebitIBAN_02
    Inherits Record

#Region " Member Variables "

    ''' <summary>
    ''' The trailing numbers are the on-file widths, matching intColumnLengths in Deserialize.
    ''' Together they total 400.
    ''' </summary>
    Private mRecType As Byte                    '1
    Private mTotalRecords As Long               '5
    Private mTotalAmount As Double              '12
    Private mFiller As String                   '382

#End Region

#Region " Properties "

    Public Property RecType() As Byte

        Get
            Return mRecType
        End Get

        Set(ByVal value As Byte)

            mRecType = value

        End Set

    End Property

    Public Property TotalRecords() As Long

        Get
            Return mTotalRecords
        End Get

        Set(ByVal value As Long)

            mTotalRecords = value

        End Set

    End Property

    Public Property TotalAmount() As Double

        Get
            Return mTotalAmount
        End Get

        Set(ByVal value As Double)

            mTotalAmount = value

        End Set

    End Property

    Public Property Filler() As String

        Get
            Return mFiller
        End Get

        Set(ByVal value As String)

            mFiller = value

        End Set

    End Property

#End Region

    ''' <summary>
    ''' This uses the same length-only rule as the detail record. Shorter text passes and is padded
    ''' by Deserialize.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean

        If strRecord.Length > 400 Then
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "DirectDebitIBAN_02"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' When each value fits its width, this returns exactly 400 characters. mFiller must be set,
    ''' because PadRight is called on it.
    ''' </summary>
    Public Overrides Function Serialize() As String

        Dim strSerializedRecord As String = String.Empty

        strSerializedRecord &= mRecType.ToString().PadLeft(1, "0"c) ' 1
        ' A count above 99999 writes more than 5 digits, which moves the total and the filler out
        ' of position.
        strSerializedRecord &= mTotalRecords.ToString().PadLeft(5, "0"c) ' 5
        ' Total in cents, 12 digits: 1500.00 is written "000000150000".
        strSerializedRecord &= Math.Round(mTotalAmount * 100).ToString().PadLeft(12, "0"c) ' 12
        ' Spaces fill the rest of the line when the filler is empty.
        strSerializedRecord &= mFiller.PadRight(382, " "c) ' 382

        ' No CRLF is appended, unlike the header and detail. GetDirectDebitIBAN writes the trailer
        ' last.
        Return strSerializedRecord

    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)

        Dim lstColumns As New List(Of String)
        Dim intColumnPosition As Integer = 0

        ' The widths sum to 400. The count starts at index 1, the total at index 6, and the filler
        ' at index 18.
        Dim intColumnLengths() As Integer = {1, 5, 12, 382}

        If strRecord.Length < intColumnLengths.Sum() Then
            strRecord = strRecord.PadRight(intColumnLengths.Sum(), " "c)
        End If

        For Each intColumnLength As Integer In intColumnLengths

            lstColumns.Add(strRecord.Substring(intColumnPosition, intColumnLength))
            intColumnPosition += intColumnLength
        Next

        ' A blank first column reads as 0 because of the "0" prefix.
        mRecType = CByte("0" & lstColumns(0))
        ' Five digits cap the count at 99999, which keeps the CInt in GetPain008 in range.
        mTotalRecords = CLng("0" & lstColumns(1))
        ' Cents back to units: "000000150000" reads as 1500, and a blank field reads as 0.
        mTotalAmount = CDbl("0" & lstColumns(2)) / 100.0
        ' The filler keeps its spaces as read, so writing it back preserves the full 382
        ' characters.
        mFiller = lstColumns(3)

    End Sub

End Class
