''' <summary>
''' Header line of the IBAN result file: twelve fixed-width fields totalling 313 characters. The
''' detail lines are kept in the EVRIVIKOutputIBAN_02 list.
''' </summary>
Public Class EVRIVIKOutputIBAN_01
   Inherits Record
   ''' <summary>
   ''' Fields hold the decoded values of one header line. The fillers and DebitAccount are stored
   ''' untrimmed, so spaces read by Deserialize are kept and Serialize writes them back at the same
   ''' width.
   ''' </summary>
   Private mRecType As Byte
   Private mGroupIncNum As Integer
   Private mTapeType As Byte
   Private mFiller1 As String
   Private mDebitDate As Long
   Private mTotalCreditAccounts As Integer
   Private mTotalDebitAmount As Double
   Private mFiller2 As String
   Private mDebitDate8 As Long
   Private mDebitAccount As String
   Private mFiller3 As String
   Private mFiller4 As String
   ''' <summary>
   ''' The list is created empty with the instance, so callers can add detail records at once.
   ''' Serialize and Deserialize never touch it, so detail lines are written and read by their own
   ''' class.
   ''' </summary>
   Private mEVRIVIKOutputIBAN_02 As New List(Of EVRIVIKOutputIBAN_02)
   Property RecType() As Byte
       Get
           Return mRecType
       End Get
       Set(ByVal Value As Byte)
           mRecType = Value
       End Set
   End Property
   Property GroupIncNum() As Integer
       Get
           Return mGroupIncNum
       End Get
       Set(ByVal Value As Integer)
           mGroupIncNum = Value
       End Set
   End Property
   Property TapeType() As Byte
       Get
           Return mTapeType
       End Get
       Set(ByVal Value As Byte)
           mTapeType = Value
       End Set
   End Property
   Property Filler1() As String
       Get
           Return mFiller1
       End Get
       Set(ByVal Value As String)
           mFiller1 = Value
       End Set
   End Property
   Property DebitDate() As Long
       Get
           Return mDebitDate
       End Get
       Set(ByVal Value As Long)
           mDebitDate = Value
       End Set
   End Property
   Property TotalCreditAccounts() As Integer
       Get
           Return mTotalCreditAccounts
       End Get
       Set(ByVal Value As Integer)
           mTotalCreditAccounts = Value
       End Set
   End Property
   Property TotalDebitAmount() As Double
       Get
           Return mTotalDebitAmount
       End Get
       Set(ByVal Value As Double)
           mTotalDebitAmount = Value
       End Set
   End Property
   Property Filler2() As String
       Get
           Return mFiller2
       End Get
       Set(ByVal Value As String)
           mFiller2 = Value
       End Set
   End Property
   Property DebitDate8() As Long
       Get
           Return mDebitDate8
       End Get
       Set(ByVal Value As Long)
           mDebitDate8 = Value
       End Set
   End Property
   Property DebitAccount() As String
       Get
           Return mDebitAccount
       End Get
       Set(ByVal Value As String)
           mDebitAccount = Value
       End Set
   End Property
   Property Filler3() As String
       Get
           Return mFiller3
       End Get
       Set(ByVal Value As String)
           mFiller3 = Value
       End Set
   End Property
   Property Filler4() As String
       Get
           Return mFiller4
       End Get
       Set(ByVal Value As String)
           mFiller4 = Value
       End Set
   End Property
   Property EVRIVIKOutputIBAN_02() As List(Of EVRIVIKOutputIBAN_02)
       Get
           Return mEVRIVIKOutputIBAN_02
       End Get
       Set(ByVal Value As List(Of EVRIVIKOutputIBAN_02))
           mEVRIVIKOutputIBAN_02 = Value
       End Set
   End Property
   ''' <summary>
   ''' Only overlong input is flagged: a line above 313 characters sets a Warning with code
   ''' EVRIVIKOutputIBAN01 in the inherited error fields and returns False. A shorter line passes,
   ''' because Deserialize pads it.
   ''' </summary>
   Public Overrides Function Validate(strRecord As String) As Boolean
       'put here your record specific validations
       If strRecord.Length > 313 Then
           mErrorSeverity = ErrorSeverity.Warning
           mErrorCode = "EVRIVIKOutputIBAN01"
           mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
           Return False
       Else
           Return True
       End If
   End Function
   Public Overrides Function Serialize() As String
       Dim strRecord As String = String.Empty
       ' Fields are written in the same order and widths as the Sizes array in Deserialize.
       ' PadLeft and PadRight only widen, so each value must already fit its width. The string
       ' fields must be set before this runs, because calling PadLeft on Nothing throws.
       strRecord &= mRecType.ToString.PadLeft(1, "0"c)
       strRecord &= mGroupIncNum.ToString.PadLeft(3, "0"c)
       strRecord &= mTapeType.ToString.PadLeft(2, "0"c)
       strRecord &= mFiller1.PadLeft(15, " "c)
       strRecord &= mDebitDate.ToString.PadLeft(6, "0"c)
       strRecord &= mTotalCreditAccounts.ToString.PadLeft(5, "0"c)
       ' Money is written as whole cents. For 1234.567, times 100 is 123456.7, Math.Round gives
       ' 123457 (ties go to even), and the field becomes 0000000123457.
       strRecord &= Math.Round(mTotalDebitAmount * 100).ToString("0").PadLeft(13, "0"c)
       strRecord &= mFiller2.PadLeft(27, " "c)
       strRecord &= mDebitDate8.ToString.PadLeft(8, "0"c)
       ' The account is left-aligned with trailing spaces, while the fillers are right-aligned.
       strRecord &= mDebitAccount.PadRight(27, " "c)
       strRecord &= mFiller3.ToString.PadLeft(140, " "c)
       strRecord &= mFiller4.ToString.PadLeft(66, " "c)

       ' With every value fitting its width, the returned text is the 313-character record
       ' followed by carriage return and line feed.
       strRecord &= vbNewLine
       Return strRecord
   End Function
   Public Overrides Sub Deserialize(strRecord As String)
       Dim LS As New List(Of String)
       Dim Sizes As Integer() = {1, 3, 2, 15, 6, 5, 13, 27, 8, 27, 140, 66}
       Dim lStartPos As Integer = 0
       ' Space-padding a short line to full width lets every Substring below succeed. A longer
       ' line is read only up to its first 313 characters.
       If strRecord.Length < Sizes.Sum Then strRecord = strRecord.PadRight(Sizes.Sum, " "c)
       For Each iLen As Integer In Sizes
           LS.Add(strRecord.Substring(lStartPos, iLen))
           lStartPos += iLen
       Next
       ' Numeric fields take their slices through implicit string conversion, so a slice that does
       ' not parse as the field's type makes the assignment throw.
       mRecType = LS(0)
       mGroupIncNum = LS(1)
       mTapeType = LS(2)
       mFiller1 = LS(3)
       mDebitDate = LS(4)
       mTotalCreditAccounts = LS(5)
       ' The 13-digit cent count becomes the amount: 0000000123457 divided by 100 gives 1234.57.
       mTotalDebitAmount = LS(6) / 100
       mFiller2 = LS(7)
       mDebitDate8 = LS(8)
       mDebitAccount = LS(9)
       mFiller3 = LS(10)
       mFiller4 = LS(11)
   End Sub
End Class
