' Reads and writes fixed-width bank payment text records, and converts a whole file between
' layouts. Each record class cuts a line into fields by a table of widths in Deserialize and
' rebuilds it in Serialize, with zero-padded numbers, amounts in cents and space-padded text; its
' Validate rejects only lines that are too long. EVRIVIKOutputIBANFile.ProcessFile sends each row
' to a record type by its first character: type 0 fills the single header, type 1 adds a debit
' group, and type 2 joins the first group with the same GroupIncNum, so every group must come
' before its credit rows. SaveFile then writes the header and each group followed by its credits,
' either in the same layout or mapped into the EVRIVIK record types with accounts converted to
' local form.
Imports TorroVel.Utils

#Region "--------- IBAN --------------------------------------------------------------------------------------------"
''' <summary>
''' Debit group record, 146 characters wide. It also holds the credit lines of its group in
''' EVRIVIKOutput_02; Deserialize leaves that list untouched, so the caller fills it.
''' </summary>
Public Class EVRIVIKOutput_01
    Inherits Record

    ''' <summary>
    ''' 1 Record Type = "1"
    ''' </summary>
    ''' <remarks></remarks>
    Private mRecType As Byte
    Public Property RecType As Byte
        Get
            Return mRecType
        End Get
        Set(value As Byte)
            mRecType = value
        End Set
    End Property

    ''' <summary>
    ''' 3 Group Inclusive Number Μοναδικός αριθμός ομαδοποίησης που αντιστοιχεί και στο σύνολο των συναλλαγών του ίδιου τύπου
    ''' </summary>
    ''' <remarks></remarks>
    Private mGroupIncNum As Integer
    Public Property GroupIncNum As Integer
        Get
            Return mGroupIncNum
        End Get
        Set(value As Integer)
            mGroupIncNum = value
        End Set
    End Property

    ''' <summary>
    ''' 2 Tape Type Τύπος ταινίας (01-07-).( σε Ιατρικές=06 )
    ''' </summary>
    ''' <remarks></remarks>
    Private mTapeType As Byte
    Public Property TapeType As Byte
        Get
            Return mTapeType
        End Get
        Set(value As Byte)
            mTapeType = value
        End Set
    End Property

    ''' <summary>
    ''' 15 Debit account Αριθμός λογαριασμού χρέωσης (σε περίπτωση που ο λ/σμός αποτελείται από 20 ψηφία τότε χρησιμοποιούνται τα 15 ψηφία της IBAN λ/σμών )
    ''' </summary>
    ''' <remarks></remarks>
    Private mDebitAccount As String
    Public Property DebitAccount As String
        Get
            Return mDebitAccount
        End Get
        Set(value As String)
            mDebitAccount = value
        End Set
    End Property

    ''' <summary>
    ''' 6 Debit date ΗΗΜΜΕΕ
    ''' </summary>
    ''' <remarks></remarks>
    Private mDebitDate As Long
    Public Property DebitDate As Long
        Get
            Return mDebitDate
        End Get
        Set(value As Long)
            mDebitDate = value
        End Set
    End Property

    ''' <summary>
    ''' 5 Total credit accounts
    ''' </summary>
    ''' <remarks></remarks>
    Private mTotalCreditAccounts As Integer
    Public Property TotalCreditAccounts As Integer
        Get
            Return mTotalCreditAccounts
        End Get
        Set(value As Integer)
            mTotalCreditAccounts = value
        End Set
    End Property

    ''' <summary>
    ''' 13 Total debit amount
    ''' </summary>
    ''' <remarks></remarks>
    Private mTotalDebitAmount As Double
    Public Property TotalDebitAmount As Double
        Get
            Return mTotalDebitAmount
        End Get
        Set(value As Double)
            mTotalDebitAmount = value
        End Set
    End Property

    ''' <summary>
    ''' 27 Filler1 Blank
    ''' </summary>
    ''' <remarks></remarks>
    Private mFiller1 As String
    Public Property Filler1 As String
        Get
            Return mFiller1
        End Get
        Set(value As String)
            mFiller1 = value
        End Set
    End Property

    ''' <summary>
    ''' 8 Debit date ΗΗΜΜΕΕΕΕ
    ''' </summary>
    ''' <remarks></remarks>
    Private mDebitDate8 As Long
    Public Property DebitDate8 As Long
        Get
            Return mDebitDate8
        End Get
        Set(value As Long)
            mDebitDate8 = value
        End Set
    End Property

    ''' <summary>
    ''' 66 Filler2 Blank
    ''' </summary>
    ''' <remarks></remarks>
    Private mFiller2 As String
    Public Property Filler2 As String
        Get
            Return mFiller2
        End Get
        Set(value As String)
            mFiller2 = value
        End Set
    End Property

    ''' <summary>
    ''' EVRIVIKOutput_02 Records Collection
    ''' </summary>
    ''' <remarks></remarks>
    Private mEVRIVIKOutput_02 As List(Of EVRIVIKOutput_02) = New List(Of EVRIVIKOutput_02)
    Public Property EVRIVIKOutput_02 As List(Of EVRIVIKOutput_02)
        Get
            Return mEVRIVIKOutput_02
        End Get
        Set(value As List(Of EVRIVIKOutput_02))
            mEVRIVIKOutput_02 = value
        End Set
    End Property

    ''' <summary>
    ''' Only a line longer than 146 characters fails, and 146 is the sum of the width table in
    ''' Deserialize. A shorter line passes because Deserialize pads it. On failure the inherited
    ''' error fields get Warning severity and this class's code for the caller to read.
    ''' </summary>
    Public Overrides Function Validate(strRecord As String) As Boolean
        If (strRecord.Length > 146) Then
            mErrorSeverity = TorroVel.ErrorSeverity.Warning
            mErrorCode = "EVRIVIKOutput01"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes the fields in layout order with widths 1,3,2,15,6,5,13,27,8,66, which total 146, and
    ''' ends with CRLF. PadLeft sets only a minimum width, so a value longer than its width is not
    ''' cut and pushes every later field to the right. Each string field must be set, or its pad
    ''' call throws.
    ''' </summary>
    Public Overrides Function Serialize() As String
        Dim strResult As String = String.Empty
        strResult &= mRecType.ToString().PadLeft(1, "0"c)
        strResult &= mGroupIncNum.ToString().PadLeft(3, "0"c)
        strResult &= mTapeType.ToString().PadLeft(2, "0"c)
        strResult &= mDebitAccount.PadLeft(15, "0"c)
        ' DebitDate is stored as a Long, so a leading zero is lost when the line is read and comes
        ' back here: 12345 is written as "012345".
        strResult &= mDebitDate.ToString().PadLeft(6, "0"c)
        strResult &= mTotalCreditAccounts.ToString().PadLeft(5, "0"c)
        ' Amounts are written in whole cents with no decimal point. For example, 1234.56 * 100 =
        ' 123456, written as "0000000123456". Rounding to a whole number comes before formatting.
        strResult &= Math.Round(mTotalDebitAmount * 100).ToString("0").PadLeft(13, "0"c)
        ' Fillers are right-aligned with spaces. A blank filler read by Deserialize is already 27
        ' characters wide, so it comes back unchanged.
        strResult &= mFiller1.PadLeft(27, " "c)
        strResult &= mDebitDate8.ToString().PadLeft(8, "0"c)
        strResult &= mFiller2.ToString().PadLeft(66, " "c)
        strResult &= vbCrLf
        Return strResult
    End Function

    ''' <summary>
    ''' Cuts the line into consecutive fields by the width table, so the table order must match the
    ''' assignments below and the order used in Serialize. Numeric fields pass through CByte, CInt,
    ''' CLng or CDbl, which throw on text that is not a number. Text fields keep their padding, so a
    ''' later Serialize gives back the same width.
    ''' </summary>
    Public Overrides Sub Deserialize(strRecord As String)
        Dim lstFields As New List(Of String)
        Dim arrLengths As Integer() = {1, 3, 2, 15, 6, 5, 13, 27, 8, 66}
        Dim intPosition As Integer = 0

        ' A short line is padded with spaces to 146 characters so that every Substring stays in
        ' range. A line longer than 146 is read only from its first 146 characters.
        If strRecord.Length < arrLengths.Sum() Then strRecord = strRecord.PadRight(arrLengths.Sum(), " "c)

        For Each intLength As Integer In arrLengths
            lstFields.Add(strRecord.Substring(intPosition, intLength))
            intPosition += intLength
        Next

        mRecType = CByte(lstFields(0))
        mGroupIncNum = CInt(lstFields(1))
        mTapeType = CByte(lstFields(2))
        mDebitAccount = lstFields(3)
        mDebitDate = CLng(lstFields(4))
        mTotalCreditAccounts = CInt(lstFields(5))
        ' Converts back from cents: "0000000123456" gives 123456 / 100 = 1234.56.
        mTotalDebitAmount = CDbl(lstFields(6)) / 100
        mFiller1 = lstFields(7)
        mDebitDate8 = CLng(lstFields(8))
        mFiller2 = lstFields(9)
    End Sub
End Class


''' <summary>
''' Credit line record, 146 characters wide. GroupIncNum ties it to its debit group and RecordIncNum
''' numbers it within the group. It also holds the reason indicator, the rejection code and
''' description, and a second amount.
''' </summary>
Public Class EVRIVIKOutput_02
    Inherits Record

    ''' <summary>
    ''' 1 Record Type = "2"
    ''' </summary>
    ''' <remarks></remarks>
    Private mRecType As Byte
    Public Property RecType As Byte
        Get
            Return mRecType
        End Get
        Set(value As Byte)
            mRecType = value
        End Set
    End Property

    ''' <summary>
    ''' 3 Group Inclusive Number Μοναδικός αριθμός ομαδοποίησης που αντιστοιχεί και στο σύνολο των συναλλαγών του ίδιου τύπου
    ''' </summary>
    ''' <remarks></remarks>
    Private mGroupIncNum As Integer
    Public Property GroupIncNum As Integer
        Get
            Return mGroupIncNum
        End Get
        Set(value As Integer)
            mGroupIncNum = value
        End Set
    End Property

    ''' <summary>
    ''' 5 Record Inclusive Number
    ''' </summary>
    ''' <remarks></remarks>
    Private mRecordIncNum As Long
    Public Property RecordIncNum As Long
        Get
            Return mRecordIncNum
        End Get
        Set(value As Long)
            mRecordIncNum = value
        End Set
    End Property

    ''' <summary>
    ''' 15 Credit account Αριθμός λογαριασμού προς πίστωση ( σε περίπτωση που ο λ/σμός αποτελείται από 20 ψηφία τότε χρησιμοποιούνται τα 15 ψηφία της IBAN λ/σμών )
    ''' </summary>
    ''' <remarks></remarks>
    Private mCreditAccount As String
    Public Property CreditAccount As String
        Get
            Return mCreditAccount
        End Get
        Set(value As String)
            mCreditAccount = value
        End Set
    End Property

    ''' <summary>
    ''' 10 Credit amount
    ''' </summary>
    ''' <remarks></remarks>
    Private mCreditAmount As Double
    Public Property CreditAmount As Double
        Get
            Return mCreditAmount
        End Get
        Set(value As Double)
            mCreditAmount = value
        End Set
    End Property

    ''' <summary>
    ''' 1 Reason Indicator ( 0=πληρωμή και 1=ακυρωμένο )
    ''' </summary>
    ''' <remarks></remarks>
    Private mReasonIndicator As Byte
    Public Property ReasonIndicator As Byte
        Get
            Return mReasonIndicator
        End Get
        Set(value As Byte)
            mReasonIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' 1 Filler1 Blank
    ''' </summary>
    ''' <remarks></remarks>
    Private mFiller1 As String
    Public Property Filler1 As String
        Get
            Return mFiller1
        End Get
        Set(value As String)
            mFiller1 = value
        End Set
    End Property

    ''' <summary>
    ''' 20 Reason
    ''' </summary>
    ''' <remarks></remarks>
    Private mReason As String
    Public Property Reason As String
        Get
            Return mReason
        End Get
        Set(value As String)
            mReason = value
        End Set
    End Property

    ''' <summary>
    ''' 24 Filler2 Blank
    ''' </summary>
    ''' <remarks></remarks>
    Private mFiller2 As String
    Public Property Filler2 As String
        Get
            Return mFiller2
        End Get
        Set(value As String)
            mFiller2 = value
        End Set
    End Property

    ''' <summary>
    ''' 3 Rejection Code ( σε περίπτωση πληρωμής υπάρχει η ένδειξη 000)
    ''' </summary>
    ''' <remarks></remarks>
    Private mRejectionCode As Integer
    Public Property RejectionCode As Integer
        Get
            Return mRejectionCode
        End Get
        Set(value As Integer)
            mRejectionCode = value
        End Set
    End Property

    ''' <summary>
    ''' 50 Rejection Description ( Για πληρωμή εμφανίζεται το "ΕΞΟΦΛΗΘΗΚΕ" )
    ''' </summary>
    ''' <remarks></remarks>
    Private mRejectionDescription As String
    Public Property RejectionDescription As String
        Get
            Return mRejectionDescription
        End Get
        Set(value As String)
            mRejectionDescription = value
        End Set
    End Property

    ''' <summary>
    ''' 13 Πραγματικό ποσό
    ''' </summary>
    ''' <remarks></remarks>
    Private mTransactionAmount As Double
    Public Property TransactionAmount As Double
        Get
            Return mTransactionAmount
        End Get
        Set(value As Double)
            mTransactionAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same rule as the debit record: only lines longer than 146 characters fail, with
    ''' Warning severity and code EVRIVIKOutput02.
    ''' </summary>
    Public Overrides Function Validate(strRecord As String) As Boolean
        If (strRecord.Length > 146) Then
            mErrorSeverity = TorroVel.ErrorSeverity.Warning
            mErrorCode = "EVRIVIKOutput02"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes widths 1,3,5,15,10,1,1,20,24,3,50,13, which total 146, and ends with CRLF. The free
    ''' text fields Reason and RejectionDescription are left-aligned with PadRight, while numbers
    ''' and the account are right-aligned with zeros.
    ''' </summary>
    Public Overrides Function Serialize() As String
        Dim strResult As String = String.Empty
        strResult &= mRecType.ToString().PadLeft(1, "0"c)
        strResult &= mGroupIncNum.ToString().PadLeft(3, "0"c)
        strResult &= mRecordIncNum.ToString().PadLeft(5, "0"c)
        strResult &= mCreditAccount.ToString().PadLeft(15, "0"c)
        ' The credit amount has only 10 digits in cents. For example, 25.5 becomes 2550 and is
        ' written as "0000002550". An amount of 100,000,000.00 or more needs 11 digits and widens
        ' the line.
        strResult &= Math.Round(mCreditAmount * 100).ToString("0").PadLeft(10, "0"c)
        strResult &= mReasonIndicator.ToString().PadLeft(1, "0"c)
        strResult &= mFiller1.ToString().PadLeft(1, " "c)
        strResult &= mReason.PadRight(20, " "c)
        strResult &= mFiller2.ToString().PadLeft(24, " "c)
        ' RejectionCode is an Integer, so "000" read from the file becomes 0 and is padded back to
        ' "000" here.
        strResult &= mRejectionCode.ToString().PadLeft(3, "0"c)
        strResult &= mRejectionDescription.PadRight(50, " "c)
        strResult &= Math.Round(mTransactionAmount * 100).ToString("0").PadLeft(13, "0"c)
        strResult &= vbCrLf
        Return strResult
    End Function

    ''' <summary>
    ''' Splits the line the same way as the debit record, using this record's own width table. The
    ''' table order must match Serialize.
    ''' </summary>
    Public Overrides Sub Deserialize(strRecord As String)
        Dim lstFields As New List(Of String)
        Dim arrLengths As Integer() = {1, 3, 5, 15, 10, 1, 1, 20, 24, 3, 50, 13}
        Dim intPosition As Integer = 0

        ' Pads a short line with spaces to the 146-character layout so that every Substring below
        ' stays in range.
        If strRecord.Length < arrLengths.Sum() Then strRecord = strRecord.PadRight(arrLengths.Sum(), " "c)

        For Each intLength As Integer In arrLengths
            lstFields.Add(strRecord.Substring(intPosition, intLength))
            intPosition += intLength
        Next

        mRecType = CByte(lstFields(0))
        mGroupIncNum = CInt(lstFields(1))
        mRecordIncNum = CLng(lstFields(2))
        mCreditAccount = lstFields(3)
        mCreditAmount = CDbl(lstFields(4)) / 100
        mReasonIndicator = CByte(lstFields(5))
        mFiller1 = lstFields(6)
        mReason = lstFields(7)
        mFiller2 = lstFields(8)
        mRejectionCode = CInt(lstFields(9))
        mRejectionDescription = lstFields(10)
        ' Both amounts are held in cents in the line, so each one is divided by 100:
        ' "0000000002550" gives 25.5.
        mTransactionAmount = CDbl(lstFields(11)) / 100
    End Sub
End Class

Partial Public Class EVRIVIKOutputIBANFile
    Inherits File

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The single header record, created up front so that ProcessFile can deserialize straight into
    ''' it. A second type-0 row overwrites the first one.
    ''' </summary>
    Private mEVRIVIKOutputIBAN_00 As EVRIVIKOutputIBAN_00 = New EVRIVIKOutputIBAN_00
    Public Property EVRIVIKOutputIBAN_00() As EVRIVIKOutputIBAN_00
        Get
            Return mEVRIVIKOutputIBAN_00
        End Get
        Set(value As EVRIVIKOutputIBAN_00)
            mEVRIVIKOutputIBAN_00 = value
        End Set
    End Property

    ''' <summary>
    ''' Debit groups in file order. Each group holds its own credit rows, which ProcessFile attaches
    ''' by group number.
    ''' </summary>
    Private mEVRIVIKOutputIBAN_01 As List(Of EVRIVIKOutputIBAN_01) = New List(Of EVRIVIKOutputIBAN_01)
    Public Property EVRIVIKOutputIBAN_01() As List(Of EVRIVIKOutputIBAN_01)
        Get
            Return mEVRIVIKOutputIBAN_01
        End Get
        Set(value As List(Of EVRIVIKOutputIBAN_01))
            mEVRIVIKOutputIBAN_01 = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the rows from the inherited FileStream and sends each one to a record type by its
    ''' first character. Any exception ends the whole pass and is recorded as code 999 with Critical
    ''' severity. That includes a conversion failure inside Deserialize and a credit row with no
    ''' matching group. Records already added stay in the lists.
    ''' </summary>
    Public Overrides Sub ProcessFile()
        Try
            ' mCurrentRow starts at 1 and goes up for every row, blank or not, so it matches the
            ' row's position in the file when an error is reported.
            mCurrentRow = 1
            mFileRows = Utils.File.LoadTextFile(FileStream, ByPass737)

            For Each mFileRow As String In mFileRows
                If Not mFileRow Is String.Empty Then

                    ' The record type is the first character of the row, so the row must have at
                    ' least one character.
                    Select Case mFileRow.Substring(0, 1)
                        Case "0"
                            ' The header is deserialized before it is validated, so a bad numeric
                            ' field throws here instead of being reported by Validate. The data
                            ' stays in the shared header even if validation then fails.
                            EVRIVIKOutputIBAN_00.Deserialize(mFileRow)
                            If EVRIVIKOutputIBAN_00.Validate(mFileRow) = False Then
                                ' A validation failure goes to HandleRecordError. A positive
                                ' result stops reading; otherwise the loop moves on to the next
                                ' row.
                                If HandleRecordError(EVRIVIKOutputIBAN_00) > 0 Then
                                    Exit For
                                End If
                            End If

                        Case "1"
                            ' Each row gets a new object, which joins the list only if it passes
                            ' validation. A rejected group is therefore missing when its credit
                            ' rows look for it below.
                            Dim mEVRIVIKOutputIBAN_01 = New EVRIVIKOutputIBAN_01
                            mEVRIVIKOutputIBAN_01.Deserialize(mFileRow)
                            If mEVRIVIKOutputIBAN_01.Validate(mFileRow) Then
                                Me.EVRIVIKOutputIBAN_01.Add(mEVRIVIKOutputIBAN_01)
                            Else
                                If HandleRecordError(mEVRIVIKOutputIBAN_01) > 0 Then
                                    Exit For
                                End If
                            End If

                        Case "2"
                            Dim mEVRIVIKOutputIBAN_02 As New EVRIVIKOutputIBAN_02
                            mEVRIVIKOutputIBAN_02.Deserialize(mFileRow)
                            If mEVRIVIKOutputIBAN_02.Validate(mFileRow) Then
                                ' Finds the first debit group with the same GroupIncNum. First
                                ' throws when no group matches, and the Catch turns that into a
                                ' critical error, so every credit row must follow its group's
                                ' type-1 row. If two groups share a number, all the matching
                                ' credits go to the earlier group.
                                Me.EVRIVIKOutputIBAN_01. _
                                                Where(Function(obj) obj.GroupIncNum = mEVRIVIKOutputIBAN_02.GroupIncNum). _
                                                Select(Function(obj) obj). _
                                                First(). _
                                                    EVRIVIKOutputIBAN_02.Add(mEVRIVIKOutputIBAN_02)
                            Else
                                If HandleRecordError(mEVRIVIKOutputIBAN_02) > 0 Then
                                    Exit For
                                End If
                            End If

                        Case Else ' unexpected record type
                            ' An unknown record type sets a record-level error but does not leave
                            ' the loop, so later rows are still read. A later error can overwrite
                            ' these fields.
                            mErrorCode = 1
                            mErrorSeverity = ErrorSeverity.RecordError
                            mErrorMessage = "EVRIVIKOutputIBANFile: Invalid record type '" & mFileRow.Substring(0, 1) & "'."
                            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."

                    End Select
                End If

                mCurrentRow += 1

            Next
        Catch ex As Exception
            ' The exception text goes into the technical message, and the user gets a fixed Greek
            ' message asking them to check the file and try again.
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the output layout from TargetFileType. Any value not listed returns Nothing.
    ''' </summary>
    Public Overrides Function SaveFile() As Byte()
        Dim result As Byte() = Nothing
        Select Case TargetFileType
            Case FileType.EVRIVIK
                result = GetEVRIVIK()
            Case FileType.EVRIVIKOutputIBAN
                result = GetEVRIVIKOutputIBAN()
            Case FileType.Pain001
                result = GetPain001()
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Rebuilds the file in the EVRIVIK record layout: one header, then each debit group followed
    ''' by its credits, in the same nesting ProcessFile built.
    ''' </summary>
    Private Function GetEVRIVIK() As Byte()
        Dim lstOutput As New List(Of String)

        ' Header fields are copied one to one from the parsed header. Its Filler2 and Filler3 are
        ' not carried over.
        Dim objEVRIVIK_00 As New EVRIVIK_00
        objEVRIVIK_00.RecType = Me.EVRIVIKOutputIBAN_00.RecType
        objEVRIVIK_00.GroupIncNum = Me.EVRIVIKOutputIBAN_00.GroupIncNum
        objEVRIVIK_00.CustomerCode = Me.EVRIVIKOutputIBAN_00.CustomerCode
        objEVRIVIK_00.PayrollYear = Me.EVRIVIKOutputIBAN_00.PayrollYear
        objEVRIVIK_00.TapeNumber = Me.EVRIVIKOutputIBAN_00.TapeNumber
        objEVRIVIK_00.ContractNumber = Me.EVRIVIKOutputIBAN_00.ContractNumber
        objEVRIVIK_00.Reason = Me.EVRIVIKOutputIBAN_00.Reason
        objEVRIVIK_00.AbeyanceIndicator = Me.EVRIVIKOutputIBAN_00.AbeyanceIndicator
        objEVRIVIK_00.ReasonIndicator = Me.EVRIVIKOutputIBAN_00.ReasonIndicator
        objEVRIVIK_00.CurrencyISOCode = Me.EVRIVIKOutputIBAN_00.CurrencyISOCode
        objEVRIVIK_00.ServiceCode = Me.EVRIVIKOutputIBAN_00.ServiceCode
        objEVRIVIK_00.AlphanetID = Me.EVRIVIKOutputIBAN_00.AlphanetID
        objEVRIVIK_00.Filler1 = Me.EVRIVIKOutputIBAN_00.Filler1
        objEVRIVIK_00.Year = Me.EVRIVIKOutputIBAN_00.Year
        lstOutput.Add(objEVRIVIK_00.Serialize())

        For Each objOutput01 In Me.EVRIVIKOutputIBAN_01
            Dim objEVRIVIK_01 As New EVRIVIK_01
            objEVRIVIK_01.RecType = objOutput01.RecType
            objEVRIVIK_01.GroupIncNum = objOutput01.GroupIncNum
            objEVRIVIK_01.TapeType = objOutput01.TapeType
            ' The debit account is passed through IbanUtils.GetLocalAccount in Greek country mode
            ' before it goes into the output record.
            objEVRIVIK_01.DebitAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, objOutput01.DebitAccount)
            objEVRIVIK_01.DebitDate = objOutput01.DebitDate
            objEVRIVIK_01.TotalCreditAccounts = objOutput01.TotalCreditAccounts
            objEVRIVIK_01.TotalDebitAmount = objOutput01.TotalDebitAmount
            objEVRIVIK_01.Filler1 = objOutput01.Filler2
            objEVRIVIK_01.DebitDate8 = objOutput01.DebitDate8
            lstOutput.Add(objEVRIVIK_01.Serialize())

            ' Credits are written right after their own debit record, so the output is ordered by
            ' group, not by the order the credit rows had in the input.
            For Each mEVRIVIKOutputIBAN_02 In objOutput01.EVRIVIKOutputIBAN_02
                Dim objEVRIVIK_02 As New EVRIVIK_02
                objEVRIVIK_02.RecType = mEVRIVIKOutputIBAN_02.RecType
                objEVRIVIK_02.GroupIncNum = mEVRIVIKOutputIBAN_02.GroupIncNum
                objEVRIVIK_02.RecordIncNum = mEVRIVIKOutputIBAN_02.RecordIncNum
                ' Credit accounts go through the same local-account conversion as the debit
                ' account.
                objEVRIVIK_02.CreditAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, mEVRIVIKOutputIBAN_02.CreditAccount)
                objEVRIVIK_02.CreditAmount = mEVRIVIKOutputIBAN_02.CreditAmount
                objEVRIVIK_02.ReasonIndicator = mEVRIVIKOutputIBAN_02.ReasonIndicator
                objEVRIVIK_02.Filler1 = mEVRIVIKOutputIBAN_02.Filler2
                objEVRIVIK_02.Reason = mEVRIVIKOutputIBAN_02.Reason
                objEVRIVIK_02.Filler2 = mEVRIVIKOutputIBAN_02.Filler3
                lstOutput.Add(objEVRIVIK_02.Serialize())
            Next
        Next

        ' Utils.File.SaveTextFile turns the collected rows into the bytes that SaveFile returns.
        Return Utils.File.SaveTextFile(lstOutput, False)
    End Function

    ''' <summary>
    ''' Writes the input layout back out: the header, then each group and its credits. Credits were
    ''' attached to groups when the file was read, so this also gathers credit rows under their
    ''' debit row.
    ''' </summary>
    Private Function GetEVRIVIKOutputIBAN() As Byte()
        Dim data As New List(Of String)

        data.Add(Me.EVRIVIKOutputIBAN_00.Serialize())

        For Each mEVRIVIKOutputIBAN_01 As EVRIVIKOutputIBAN_01 In Me.EVRIVIKOutputIBAN_01
            data.Add(mEVRIVIKOutputIBAN_01.Serialize())
            For Each mEVRIVIKOutputIBAN_02 In mEVRIVIKOutputIBAN_01.EVRIVIKOutputIBAN_02
                data.Add(mEVRIVIKOutputIBAN_02.Serialize())
            Next
        Next

        Return Utils.File.SaveTextFile(data, False)
    End Function

    ''' <summary>
    ''' Maps the header's service code to a four-letter payment category. The codes 199, 000 or
    ''' blank give SALA, 401 gives SUPP, 189 gives DIVD, and any other code returns an empty string.
    ''' The header must already be deserialized, because Trim is called on ServiceCode.
    ''' </summary>
    Private Function GetEVRIVIKToPainFileType() As String
        Dim PaymentInformationIdentification As String = String.Empty

        '** Payment Information Identification
        Select Case EVRIVIKOutputIBAN_00.ServiceCode.Trim()
            ' Trim turns an all-space service code into "", so it matches this case.
            Case "199", "000", ""
                PaymentInformationIdentification = "SALA"
            Case "401"
                PaymentInformationIdentification = "SUPP"
            Case "189"
                PaymentInformationIdentification = "DIVD"
        End Select

        Return PaymentInformationIdentification
    End Function

End Class

#End Region

#Region "--------- Records --------------------------------------------------------------------------------------------"

''' <summary>
''' Header record, 313 characters wide. EVRIVIKOutputIBANFile keeps a single instance of it and
''' copies it first into every output.
''' </summary>
Public Class EVRIVIKOutputIBAN_00
    Inherits Record

    ''' <summary>
    ''' 1 EVRIVIK Header Record Type = "0"
    ''' </summary>
    ''' <remarks></remarks>
    Private mRecType As Byte
    Public Property RecType As Byte
        Get
            Return mRecType
        End Get
        Set(value As Byte)
            mRecType = value
        End Set
    End Property

    ''' <summary>
    ''' 3 Group Inclusive Number Μοναδικός αριθμός ομαδοποίησης που αντιστοιχεί και στο σύνολο των συναλλαγών του ίδιου τύπου
    ''' </summary>
    ''' <remarks></remarks>
    Private mGroupIncNum As Integer
    Public Property GroupIncNum As Integer
        Get
            Return mGroupIncNum
        End Get
        Set(value As Integer)
            mGroupIncNum = value
        End Set
    End Property

    ''' <summary>
    ''' 7 Customer Code
    ''' </summary>
    ''' <remarks></remarks>
    Private mCustomerCode As Long
    Public Property CustomerCode As Long
        Get
            Return mCustomerCode
        End Get
        Set(value As Long)
            mCustomerCode = value
        End Set
    End Property

    ''' <summary>
    ''' 2 Payroll year Έτος εκκαθάρισης (09)
    ''' </summary>
    ''' <remarks></remarks>
    Private mPayrollYear As Byte
    Public Property PayrollYear As Byte
        Get
            Return mPayrollYear
        End Get
        Set(value As Byte)
            mPayrollYear = value
        End Set
    End Property

    ''' <summary>
    ''' 3 Tape Number Αριθμός ταινίας (418)
    ''' </summary>
    ''' <remarks></remarks>
    Private mTapeNumber As Integer
    Public Property TapeNumber As Integer
        Get
            Return mTapeNumber
        End Get
        Set(value As Integer)
            mTapeNumber = value
        End Set
    End Property

    ''' <summary>
    ''' 4 Contract Number Αριθμός συμβολαίου (825)
    ''' </summary>
    ''' <remarks></remarks>
    Private mContractNumber As Integer
    Public Property ContractNumber As Integer
        Get
            Return mContractNumber
        End Get
        Set(value As Integer)
            mContractNumber = value
        End Set
    End Property

    ''' <summary>
    ''' 20 Reason Αιτιολογία
    ''' </summary>
    ''' <remarks></remarks>
    Private mReason As String
    Public Property Reason As String
        Get
            Return mReason
        End Get
        Set(value As String)
            mReason = value
        End Set
    End Property

    ''' <summary>
    ''' 1 Abeyance Indicator Ένδειξη επαναφοράς
    ''' </summary>
    ''' <remarks></remarks>
    Private mAbeyanceIndicator As String
    Public Property AbeyanceIndicator As String
        Get
            Return mAbeyanceIndicator
        End Get
        Set(value As String)
            mAbeyanceIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' 1 Reason Indicator Ένδειξη αιτιολογίας
    ''' </summary>
    ''' <remarks></remarks>
    Private mReasonIndicator As Byte
    Public Property ReasonIndicator As Byte
        Get
            Return mReasonIndicator
        End Get
        Set(value As Byte)
            mReasonIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' 3 Currency ISO code ( EUR ή GBP )
    ''' </summary>
    ''' <remarks></remarks>
    Private mCurrencyISOCode As String
    Public Property CurrencyISOCode As String
        Get
            Return mCurrencyISOCode
        End Get
        Set(value As String)
            mCurrencyISOCode = value
        End Set
    End Property

    ''' <summary>
    ''' 3 Κωδικός υπηρεσίας ( 199 πληρωμές συμβ ή λοιπές ,401 προκαταβολές , 189 μερίσματα )
    ''' </summary>
    ''' <remarks></remarks>
    Private mServiceCode As String
    Public Property ServiceCode As String
        Get
            Return mServiceCode
        End Get
        Set(value As String)
            mServiceCode = value
        End Set
    End Property

    ''' <summary>
    ''' 10 A/N ID
    ''' </summary>
    ''' <remarks></remarks>
    Private mAlphanetID As Long
    Public Property AlphanetID As Long
        Get
            Return mAlphanetID
        End Get
        Set(value As Long)
            mAlphanetID = value
        End Set
    End Property

    ''' <summary>
    ''' 18 Filler1 Blank
    ''' </summary>
    ''' <remarks></remarks>
    Private mFiller1 As String
    Public Property Filler1 As String
        Get
            Return mFiller1
        End Get
        Set(value As String)
            mFiller1 = value
        End Set
    End Property

    ''' <summary>
    ''' 4 Year YYYY Αν σημ. '000' σημαίνει σύνταξη
    ''' </summary>
    ''' <remarks></remarks>
    Private mYear As Integer
    Public Property Year As Integer
        Get
            Return mYear
        End Get
        Set(value As Integer)
            mYear = value
        End Set
    End Property

    ''' <summary>
    ''' 167 Filler2 Blank
    ''' </summary>
    ''' <remarks></remarks>
    Private mFiller2 As String
    Public Property Filler2 As String
        Get
            Return mFiller2
        End Get
        Set(value As String)
            mFiller2 = value
        End Set
    End Property

    ''' <summary>
    ''' 66 Filler3 Blank
    ''' </summary>
    ''' <remarks></remarks>
    Private mFiller3 As String
    Public Property Filler3 As String
        Get
            Return mFiller3
        End Get
        Set(value As String)
            mFiller3 = value
        End Set
    End Property

    ''' <summary>
    ''' As in the other records, only over-long lines fail, but this header reports RecordError
    ''' severity instead of Warning. 313 is the sum of its width table.
    ''' </summary>
    Public Overrides Function Validate(strRecord As String) As Boolean
        If (strRecord.Length > 313) Then
            mErrorSeverity = TorroVel.ErrorSeverity.RecordError
            mErrorCode = "EVRIVIKOutputIBAN00"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes widths 1,3,7,2,3,4,20,1,1,3,3,10,18,4,167,66, which total 313, and ends with CRLF.
    ''' Reason, CurrencyISOCode and ServiceCode are left-aligned with spaces, while numbers are
    ''' zero-padded on the left.
    ''' </summary>
    Public Overrides Function Serialize() As String
        Dim strResult As String = String.Empty
        strResult &= mRecType.ToString().PadLeft(1, "0"c)
        strResult &= mGroupIncNum.ToString().PadLeft(3, "0"c)
        strResult &= mCustomerCode.ToString().PadLeft(7, "0"c)
        ' PayrollYear is a Byte, so "09" read from the file becomes 9 and is padded back to "09"
        ' here.
        strResult &= mPayrollYear.ToString().PadLeft(2, "0"c)
        strResult &= mTapeNumber.ToString().PadLeft(3, "0"c)
        strResult &= mContractNumber.ToString().PadLeft(4, "0"c)
        strResult &= mReason.PadRight(20, " "c)
        strResult &= mAbeyanceIndicator.PadLeft(1, " "c)
        strResult &= mReasonIndicator.ToString().PadLeft(1, "0"c)
        strResult &= mCurrencyISOCode.PadRight(3, " "c)
        ' ServiceCode stays text, so a blank or short code is filled with spaces on the right
        ' instead of zeros. GetEVRIVIKToPainFileType trims it before matching.
        strResult &= mServiceCode.PadRight(3, " "c)
        strResult &= mAlphanetID.ToString().PadLeft(10, "0"c)
        strResult &= mFiller1.PadLeft(18, " "c)
        strResult &= mYear.ToString().PadLeft(4, "0"c)
        strResult &= mFiller2.PadLeft(167, " "c)
        strResult &= mFiller3.PadLeft(66, " "c)
        strResult &= vbCrLf
        Return strResult
    End Function

    ''' <summary>
    ''' Uses the same split-by-width scheme as the other records. The width table order must match
    ''' both the assignments below and Serialize.
    ''' </summary>
    Public Overrides Sub Deserialize(strRecord As String)
        Dim lstFields As New List(Of String)
        Dim arrLengths As Integer() = {1, 3, 7, 2, 3, 4, 20, 1, 1, 3, 3, 10, 18, 4, 167, 66}
        Dim intPosition As Integer = 0

        ' Pads a short line with spaces to 313 characters so every Substring stays in range.
        ' Characters past 313 are ignored.
        If strRecord.Length < arrLengths.Sum() Then strRecord = strRecord.PadRight(arrLengths.Sum(), " "c)

        For Each intLength As Integer In arrLengths
            lstFields.Add(strRecord.Substring(intPosition, intLength))
            intPosition += intLength
        Next

        mRecType = CByte(lstFields(0))
        mGroupIncNum = CInt(lstFields(1))
        mCustomerCode = CLng(lstFields(2))
        mPayrollYear = CByte(lstFields(3))
        mTapeNumber = CInt(lstFields(4))
        mContractNumber = CInt(lstFields(5))
        mReason = lstFields(6)
        ' AbeyanceIndicator, CurrencyISOCode and ServiceCode stay strings with their padding. The
        ' other codes are converted to numbers and lose their leading zeros until Serialize
        ' restores them.
        mAbeyanceIndicator = lstFields(7)
        mReasonIndicator = CByte(lstFields(8))
        mCurrencyISOCode = lstFields(9)
        mServiceCode = lstFields(10)
        ' A 10-digit value can go past Integer's upper limit of 2,147,483,647, so this field is
        ' read as a Long.
        mAlphanetID = CLng(lstFields(11))
        mFiller1 = lstFields(12)
        mYear = CInt(lstFields(13))
        mFiller2 = lstFields(14)
        mFiller3 = lstFields(15)
    End Sub
End Class

#End Region
