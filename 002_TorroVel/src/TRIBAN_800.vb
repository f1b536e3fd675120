''' <summary>
''' Holds one 500-character fixed-width record of counts, amounts and fees, and converts it to and
''' from text. Serialize writes the fields in a fixed order, zero-padding numbers on the left and
''' writing each Double amount as whole hundredths. Deserialize cuts the same widths in the same
''' order and divides the amounts by 100 again. Validate rejects only text longer than 500
''' characters, setting a warning in the error fields inherited from Record, while Deserialize pads
''' shorter input with spaces.
''' </summary>
Public Class TRIBAN_800
   Inherits Record

   ''' <summary>
   ''' Must be set before Serialize, which calls PadLeft on it directly; a Nothing value throws
   ''' there.
   ''' </summary>
   Private mRecType As String


   Private mTotalSubGroups As Long


   Private mTotalAmount As Double


   Private mTotalAlphaBankPayments As Long


   Private mTotalAlphaBankPaymentsAmount As Double


   Private mTotalDiasPayments As Long


   Private mTotalDiasPaymentsAmount As Double


   Private mTotalRejections As Long


   Private mTotalRejectionsAmount As Double


   Private mTotalAlphaBankFees As Double


   Private mTotalDiasFees As Double


   ''' <summary>
   ''' Starts empty, so Serialize writes 379 spaces when it was never set.
   ''' </summary>
   Private mFiller As String = String.Empty

   Public Property RecType As String
      Get
         Return mRecType
      End Get
      Set(value As String)
         mRecType = value
      End Set
   End Property

   Public Property TotalSubGroups As Long
      Get
         Return mTotalSubGroups
      End Get
      Set(value As Long)
         mTotalSubGroups = value
      End Set
   End Property

   Public Property TotalAmount As Double
      Get
         Return mTotalAmount
      End Get
      Set(value As Double)
         mTotalAmount = value
      End Set
   End Property

   Public Property TotalAlphaBankPayments As Long
      Get
         Return mTotalAlphaBankPayments
      End Get
      Set(value As Long)
         mTotalAlphaBankPayments = value
      End Set
   End Property

   Public Property TotalAlphaBankPaymentsAmount As Double
      Get
         Return mTotalAlphaBankPaymentsAmount
      End Get
      Set(value As Double)
         mTotalAlphaBankPaymentsAmount = value
      End Set
   End Property

   Public Property TotalDiasPayments As Long
      Get
         Return mTotalDiasPayments
      End Get
      Set(value As Long)
         mTotalDiasPayments = value
      End Set
   End Property

   Public Property TotalDiasPaymentsAmount As Double
      Get
         Return mTotalDiasPaymentsAmount
      End Get
      Set(value As Double)
         mTotalDiasPaymentsAmount = value
      End Set
   End Property

   Public Property TotalRejections As Long
      Get
         Return mTotalRejections
      End Get
      Set(value As Long)
         mTotalRejections = value
      End Set
   End Property

   Public Property TotalRejectionsAmount As Double
      Get
         Return mTotalRejectionsAmount
      End Get
      Set(value As Double)
         mTotalRejectionsAmount = value
      End Set
   End Property

   Public Property TotalAlphaBankFees As Double
      Get
         Return mTotalAlphaBankFees
      End Get
      Set(value As Double)
         mTotalAlphaBankFees = value
      End Set
   End Property

   Public Property TotalDiasFees As Double
      Get
         Return mTotalDiasFees
      End Get
      Set(value As Double)
         mTotalDiasFees = value
      End Set
   End Property

   Public Property Filler As String
      Get
         Return mFiller
      End Get
      Set(value As String)
         mFiller = value
      End Set
   End Property

   Public Overrides Function Validate(ByVal strRecord As String) As Boolean
      ' Shorter records are accepted here because Deserialize pads them to 500.
      If strRecord.Length > 500 Then
         mErrorSeverity = TorroVel.ErrorSeverity.Warning
         mErrorCode = "TRIBAN800"
         mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
         Return False
      End If
      Return True
   End Function

   Public Overrides Function Serialize() As String
      Dim retVal As String
      retVal = String.Empty

      ' The widths add up to 500 (3+7+15+7+15+7+15+7+15+15+15+379). A value longer than its width
      ' is not cut, so the line grows and every later field shifts.
      retVal += mRecType.PadLeft(3, "0"c)
      retVal += mTotalSubGroups.ToString().PadLeft(7, "0"c)
      ' Amounts become integer hundredths, e.g. 1234.56 gives "000000000123456". Math.Round rounds
      ' halves to even by default, so 0.125 gives 12.
      retVal += Math.Round(mTotalAmount * 100).ToString("0").PadLeft(15, "0"c)
      retVal += mTotalAlphaBankPayments.ToString().PadLeft(7, "0"c)
      retVal += Math.Round(mTotalAlphaBankPaymentsAmount * 100).ToString("0").PadLeft(15, "0"c)
      retVal += mTotalDiasPayments.ToString().PadLeft(7, "0"c)
      retVal += Math.Round(mTotalDiasPaymentsAmount * 100).ToString("0").PadLeft(15, "0"c)
      retVal += mTotalRejections.ToString().PadLeft(7, "0"c)
      retVal += Math.Round(mTotalRejectionsAmount * 100).ToString("0").PadLeft(15, "0"c)
      retVal += Math.Round(mTotalAlphaBankFees * 100).ToString("0").PadLeft(15, "0"c)
      retVal += Math.Round(mTotalDiasFees * 100).ToString("0").PadLeft(15, "0"c)
      retVal += mFiller.PadRight(379, " "c)

      Return retVal
   End Function


   Public Overrides Sub Deserialize(ByVal strRecord As String)
      Dim parts As New List(Of String)()
      ' Field widths in serialization order; their sum, 500, is also the padded length.
      Dim positions As Integer() = {3, 7, 15, 7, 15, 7, 15, 7, 15, 15, 15, 379}
      Dim startPosition As Integer = 0
      Dim length As Integer


      ' Padding with spaces keeps every Substring below within bounds. Longer input is not
      ' trimmed, and its characters past 500 are ignored.
      If (strRecord.Length < positions.Sum) Then
         strRecord = strRecord.PadRight(positions.Sum(), " "c)
      End If


      For Each length In positions
         parts.Add(strRecord.Substring(startPosition, length))
         startPosition += length
      Next


      mRecType = parts(0)
      ' Prefixing "0" leaves a digit field unchanged and lets a field of only spaces, such as
      ' padding, convert to 0.
      mTotalSubGroups = CLng("0" & parts(1))
      ' Dividing by 100 undoes the scaling in Serialize, e.g. "000000000123456" gives 1234.56.
      mTotalAmount = CDbl("0" & parts(2)) / 100
      mTotalAlphaBankPayments = CLng("0" & parts(3))
      mTotalAlphaBankPaymentsAmount = CDbl("0" & parts(4)) / 100
      mTotalDiasPayments = CLng("0" & parts(5))
      mTotalDiasPaymentsAmount = CDbl("0" & parts(6)) / 100
      mTotalRejections = CLng("0" & parts(7))
      mTotalRejectionsAmount = CDbl("0" & parts(8)) / 100
      mTotalAlphaBankFees = CDbl("0" & parts(9)) / 100
      mTotalDiasFees = CDbl("0" & parts(10)) / 100
      ' The filler keeps its trailing spaces, so serializing it again reproduces the same 379
      ' characters.
      mFiller = parts(11)

   End Sub
End Class
