''' <summary>
''' Holds one transaction's data: status and status reason fields, the original instruction and
''' end-to-end ids, the amount, dates, mandate data, and the parties, accounts and agents on both
''' sides. Every value is a string stored and returned unchanged, except InstructedAmount, which is
''' a Double. Instances live in the TransactionInfo list of OriginalPaymentInformation, whose
''' constructor creates that list empty.
''' </summary>
Public Class TransactionInfo
	Private mStatusId As String
	''' <summary>
	''' OriginalInstructionId and OriginalEndToEndId are separate from StatusId. Nothing here links
	''' them to the PaymentInstructionId or PaymentEndToEndId of DirectDebitTransactionInformation,
	''' so any matching is up to the caller.
	''' </summary>
	Private mOriginalInstructionId As String
	Private mOriginalEndToEndId As String
	Private mTransactionStatus As String
	''' <summary>
	''' The status reason is spread over five strings (name, id, BIC or BEI, code and additional
	''' info) rather than one nested object, so each is set and read on its own and may be Nothing
	''' independently.
	''' </summary>
	Private mStatusReasonInfoName As String
	Private mStatusReasonInfoId As String
	Private mStatusReasonInfoBICOrBEI As String
	Private mStatusReasonInfoCode As String
	Private mStatusReasonInfoAdditionalInfo As String
	''' <summary>
	''' This defaults to 0 until set. Unlike the pain.008 parser, this class does no text-to-number
	''' conversion, so callers must convert decimal text themselves.
	''' </summary>
	Private mInstructedAmount As Double
	''' <summary>
	''' Both dates are plain strings with no format check, and they may hold different values or
	''' either may be Nothing.
	''' </summary>
	Private mRequestedExecutionDate As String
	Private mRequestedCollectionDate As String
	''' <summary>
	''' This is a single string, whereas PaymentInformation008 keeps the service level, local
	''' instrument and sequence type as three separate codes.
	''' </summary>
	Private mPaymentTypeInfo As String
	''' <summary>
	''' The mandate id and its signature date are independent fields, and nothing here requires both
	''' or neither to be set.
	''' </summary>
	Private mMandateId As String
	Private mMandateDateOfSignature As String
	Private mPaymentMethod As String
	Private mRemittanceInfo As String
	''' <summary>
	''' Each party, account and agent is held as one string; no separate structure such as a name
	''' plus an identifier is kept.
	''' </summary>
	Private mUltimateDebtor As String
	Private mDebtor As String
	''' <summary>
	''' DebtorOtherId and DebtorIssuer exist only on the debtor side, and the creditor fields have
	''' no matching pair.
	''' </summary>
	Private mDebtorOtherId As String
	Private mDebtorIssuer As String
	Private mDebtorAccount As String
	Private mDebtorAgent As String
	Private mCreditorAgent As String
	Private mCreditor As String
	Private mCreditorAccount As String
	Private mUltimateCreditor As String

	Public Property StatusId() As String
		Get
			Return Me.mStatusId
		End Get
		Set(ByVal value As String)
			Me.mStatusId = value
		End Set
	End Property

	Public Property OriginalInstructionId() As String
		Get
			Return Me.mOriginalInstructionId
		End Get
		Set(ByVal value As String)
			Me.mOriginalInstructionId = value
		End Set
	End Property

	Public Property OriginalEndToEndId() As String
		Get
			Return Me.mOriginalEndToEndId
		End Get
		Set(ByVal value As String)
			Me.mOriginalEndToEndId = value
		End Set
	End Property

	Public Property TransactionStatus() As String
		Get
			Return Me.mTransactionStatus
		End Get
		Set(ByVal value As String)
			Me.mTransactionStatus = value
		End Set
	End Property

	Public Property StatusReasonInfoName() As String
		Get
			Return Me.mStatusReasonInfoName
		End Get
		Set(ByVal value As String)
			Me.mStatusReasonInfoName = value
		End Set
	End Property

	Public Property StatusReasonInfoId() As String
		Get
			Return Me.mStatusReasonInfoId
		End Get
		Set(ByVal value As String)
			Me.mStatusReasonInfoId = value
		End Set
	End Property

	Public Property StatusReasonInfoBICOrBEI() As String
		Get
			Return Me.mStatusReasonInfoBICOrBEI
		End Get
		Set(ByVal value As String)
			Me.mStatusReasonInfoBICOrBEI = value
		End Set
	End Property

	Public Property StatusReasonInfoCode() As String
		Get
			Return Me.mStatusReasonInfoCode
		End Get
		Set(ByVal value As String)
			Me.mStatusReasonInfoCode = value
		End Set
	End Property

	Public Property StatusReasonInfoAdditionalInfo() As String
		Get
			Return Me.mStatusReasonInfoAdditionalInfo
		End Get
		Set(ByVal value As String)
			Me.mStatusReasonInfoAdditionalInfo = value
		End Set
	End Property

	''' <summary>
	''' The getter returns the Double unchanged, so any formatting for output, such as the
	''' comma-to-period swap Pain008File performs, is left to whatever writes it.
	''' </summary>
	Public Property InstructedAmount() As Double
		Get
			Return Me.mInstructedAmount
		End Get
		Set(ByVal value As Double)
			Me.mInstructedAmount = value
		End Set
	End Property

	Public Property RequestedExecutionDate() As String
		Get
			Return Me.mRequestedExecutionDate
		End Get
		Set(ByVal value As String)
			Me.mRequestedExecutionDate = value
		End Set
	End Property

	Public Property RequestedCollectionDate() As String
		Get
			Return Me.mRequestedCollectionDate
		End Get
		Set(ByVal value As String)
			Me.mRequestedCollectionDate = value
		End Set
	End Property

	Public Property PaymentTypeInfo() As String
		Get
			Return Me.mPaymentTypeInfo
		End Get
		Set(ByVal value As String)
			Me.mPaymentTypeInfo = value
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

	Public Property MandateDateOfSignature() As String
		Get
			Return Me.mMandateDateOfSignature
		End Get
		Set(ByVal value As String)
			Me.mMandateDateOfSignature = value
		End Set
	End Property

	Public Property PaymentMethod() As String
		Get
			Return Me.mPaymentMethod
		End Get
		Set(ByVal value As String)
			Me.mPaymentMethod = value
		End Set
	End Property

	Public Property RemittanceInfo() As String
		Get
			Return Me.mRemittanceInfo
		End Get
		Set(ByVal value As String)
			Me.mRemittanceInfo = value
		End Set
	End Property

	Public Property UltimateDebtor() As String
		Get
			Return Me.mUltimateDebtor
		End Get
		Set(ByVal value As String)
			Me.mUltimateDebtor = value
		End Set
	End Property

	Public Property Debtor() As String
		Get
			Return Me.mDebtor
		End Get
		Set(ByVal value As String)
			Me.mDebtor = value
		End Set
	End Property

	Public Property DebtorOtherId() As String
		Get
			Return Me.mDebtorOtherId
		End Get
		Set(ByVal value As String)
			Me.mDebtorOtherId = value
		End Set
	End Property

	Public Property DebtorIssuer() As String
		Get
			Return Me.mDebtorIssuer
		End Get
		Set(ByVal value As String)
			Me.mDebtorIssuer = value
		End Set
	End Property

	Public Property DebtorAccount() As String
		Get
			Return Me.mDebtorAccount
		End Get
		Set(ByVal value As String)
			Me.mDebtorAccount = value
		End Set
	End Property

	Public Property DebtorAgent() As String
		Get
			Return Me.mDebtorAgent
		End Get
		Set(ByVal value As String)
			Me.mDebtorAgent = value
		End Set
	End Property

	Public Property CreditorAgent() As String
		Get
			Return Me.mCreditorAgent
		End Get
		Set(ByVal value As String)
			Me.mCreditorAgent = value
		End Set
	End Property

	Public Property Creditor() As String
		Get
			Return Me.mCreditor
		End Get
		Set(ByVal value As String)
			Me.mCreditor = value
		End Set
	End Property

	Public Property CreditorAccount() As String
		Get
			Return Me.mCreditorAccount
		End Get
		Set(ByVal value As String)
			Me.mCreditorAccount = value
		End Set
	End Property

	''' <summary>
	''' Like every other member, this is set and read only through its property. The class has no
	''' constructor logic, so all strings start as Nothing.
	''' </summary>
	Public Property UltimateCreditor() As String
		Get
			Return Me.mUltimateCreditor
		End Get
		Set(ByVal value As String)
			Me.mUltimateCreditor = value
		End Set
	End Property
End Class
