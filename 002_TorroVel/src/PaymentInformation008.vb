''' <summary>
''' Holds one payment block of a direct debit initiation: the creditor, its account, agent and
''' scheme id, the payment type codes, the collection date and the charge bearer as strings, plus
''' the transactions that belong to the block. Pain008File.ProcessFile fills one instance per PmtInf
''' element, and GetPain008 writes each back with the same fields in the same order.
''' </summary>
Public Class PaymentInformation008
	Private mPaymentInfoId As String
	Private mPaymentMethod As String
	''' <summary>
	''' This is the only field GetPain008 omits when it is Nothing; every other string here is
	''' always written as an element, even when empty.
	''' </summary>
	Private mBatchBooking As String
	''' <summary>
	''' The three payment type fields are written together inside one PmtTpInf element, as
	''' SvcLvl/Cd, LclInstrm/Cd and SeqTp.
	''' </summary>
	Private mPaymentTypeInfoServiceLevelCode As String
	Private mPaymentTypeInfoLocalInstrumentCode As String
	Private mPaymentTypeInfoSequenceType As String
	''' <summary>
	''' This keeps the raw ReqdColltnDt text, and no date parsing or format check happens here or
	''' when it is written.
	''' </summary>
	Private mRequestedCollectionDate As String
	Private mCreditorName As String
	Private mCreditorAccount As String
	Private mCreditorAgentBIC As String
	Private mChargeBearer As String
	Private mCreditorSchemeId As String
	Private mCreditorSchemeName As String
	''' <summary>
	''' The list is created empty in the constructor so ProcessFile can Add to it directly, and an
	''' empty list still produces a PmtInf with no transactions on output.
	''' </summary>
	Private mDirectDebitTxonInfo As List(Of DirectDebitTransactionInformation)

	Public Property PaymentInfoId() As String
		Get
			Return Me.mPaymentInfoId
		End Get
		Set(ByVal value As String)
			Me.mPaymentInfoId = value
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

	Public Property BatchBooking() As String
		Get
			Return Me.mBatchBooking
		End Get
		Set(ByVal value As String)
			Me.mBatchBooking = value
		End Set
	End Property

	Public Property PaymentTypeInfoServiceLevelCode() As String
		Get
			Return Me.mPaymentTypeInfoServiceLevelCode
		End Get
		Set(ByVal value As String)
			Me.mPaymentTypeInfoServiceLevelCode = value
		End Set
	End Property

	Public Property PaymentTypeInfoLocalInstrumentCode() As String
		Get
			Return Me.mPaymentTypeInfoLocalInstrumentCode
		End Get
		Set(ByVal value As String)
			Me.mPaymentTypeInfoLocalInstrumentCode = value
		End Set
	End Property

	Public Property PaymentTypeInfoSequenceType() As String
		Get
			Return Me.mPaymentTypeInfoSequenceType
		End Get
		Set(ByVal value As String)
			Me.mPaymentTypeInfoSequenceType = value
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

	Public Property CreditorName() As String
		Get
			Return Me.mCreditorName
		End Get
		Set(ByVal value As String)
			Me.mCreditorName = value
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

	Public Property CreditorAgentBIC() As String
		Get
			Return Me.mCreditorAgentBIC
		End Get
		Set(ByVal value As String)
			Me.mCreditorAgentBIC = value
		End Set
	End Property

	Public Property ChargeBearer() As String
		Get
			Return Me.mChargeBearer
		End Get
		Set(ByVal value As String)
			Me.mChargeBearer = value
		End Set
	End Property

	Public Property CreditorSchemeId() As String
		Get
			Return Me.mCreditorSchemeId
		End Get
		Set(ByVal value As String)
			Me.mCreditorSchemeId = value
		End Set
	End Property

	Public Property CreditorSchemeName() As String
		Get
			Return Me.mCreditorSchemeName
		End Get
		Set(ByVal value As String)
			Me.mCreditorSchemeName = value
		End Set
	End Property

	Public Sub New()
		Me.mDirectDebitTxonInfo = New List(Of DirectDebitTransactionInformation)()
	End Sub

	''' <summary>
	''' The setter replaces the list object itself. Setting Nothing makes later Add calls and the
	''' output loop in GetPain008 throw.
	''' </summary>
	Public Property DirectDebitTxonInfo() As List(Of DirectDebitTransactionInformation)
		Get
			Return Me.mDirectDebitTxonInfo
		End Get
		Set(ByVal value As List(Of DirectDebitTransactionInformation))
			Me.mDirectDebitTxonInfo = value
		End Set
	End Property
End Class
