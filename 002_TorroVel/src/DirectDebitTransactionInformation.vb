''' <summary>
''' One DrctDbtTxInf entry. PaymentInstructionId, PurposeCode and RemittanceInfo are optional on
''' output and dropped when blank. Every other field is written even when empty.
''' </summary>
Public Class DirectDebitTransactionInformation
	''' <summary>
	''' Each field only backs the property of the same name; the String fields stay Nothing and
	''' mInstructedAmount stays 0 until their setter runs.
	''' </summary>
	Private mPaymentInstructionId As String
	Private mPaymentEndToEndId As String
	Private mInstructedAmount As Double
	Private mMandateId As String
	Private mDateOfSignature As String
	Private mAmendmentIndicator As String
	Private mDebtorAgentBIC As String
	Private mDebtorName As String
	Private mDebtorAccount As String
	Private mPurposeCode As String
	Private mRemittanceInfo As String

	Public Property PaymentInstructionId() As String
		Get
			Return Me.mPaymentInstructionId
		End Get
		Set(ByVal value As String)
			' Every setter stores the value exactly as given, with no trimming, validation or
			' length check, so a blank or Nothing value is kept.
			Me.mPaymentInstructionId = value
		End Set
	End Property

	Public Property PaymentEndToEndId() As String
		Get
			Return Me.mPaymentEndToEndId
		End Get
		Set(ByVal value As String)
			Me.mPaymentEndToEndId = value
		End Set
	End Property

	''' <summary>
	''' An empty InstdAmt reads as 0. On output the currency is always EUR and the decimal separator
	''' is a dot.
	''' </summary>
	Public Property InstructedAmount() As Double
		Get
			Return Me.mInstructedAmount
		End Get
		Set(ByVal value As Double)
			' No rounding is done here, so the Double read back is exactly the one that was set.
			Me.mInstructedAmount = value
		End Set
	End Property

	Public Property MandateId() As String
		Get
			Return Me.mMandateId
		End Get
		Set(ByVal value As String)
			Me.mMandateId = value
		End Set
	End Property

	Public Property DateOfSignature() As String
		Get
			Return Me.mDateOfSignature
		End Get
		Set(ByVal value As String)
			' The date is held as text and never parsed, so its format is whatever the caller
			' supplies.
			Me.mDateOfSignature = value
		End Set
	End Property

	Public Property AmendmentIndicator() As String
		Get
			Return Me.mAmendmentIndicator
		End Get
		Set(ByVal value As String)
			' This is a String rather than a Boolean, so its text passes through unchanged.
			Me.mAmendmentIndicator = value
		End Set
	End Property

	Public Property DebtorAgentBIC() As String
		Get
			Return Me.mDebtorAgentBIC
		End Get
		Set(ByVal value As String)
			Me.mDebtorAgentBIC = value
		End Set
	End Property

	Public Property DebtorName() As String
		Get
			Return Me.mDebtorName
		End Get
		Set(ByVal value As String)
			Me.mDebtorName = value
		End Set
	End Property

	Public Property DebtorAccount() As String
		Get
			Return Me.mDebtorAccount
		End Get
		Set(ByVal value As String)
			' The account and BIC are not checked or normalised in this class.
			Me.mDebtorAccount = value
		End Set
	End Property

	Public Property PurposeCode() As String
		Get
			Return Me.mPurposeCode
		End Get
		Set(ByVal value As String)
			Me.mPurposeCode = value
		End Set
	End Property

	Public Property RemittanceInfo() As String
		Get
			Return Me.mRemittanceInfo
		End Get
		Set(ByVal value As String)
			' Nothing and an empty string are both stored as given; this class does not tell them
			' apart.
			Me.mRemittanceInfo = value
		End Set
	End Property
End Class
