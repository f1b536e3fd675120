''' <summary>
''' Pairs an original payment information id with the list of TransactionInfo entries that belong to
''' it.
''' </summary>
Public Class OriginalPaymentInformation
	Private mOriginalPaymentInfoId As String
	Private mTransactionInfo As List(Of TransactionInfo)

	Public Property OriginalPaymentInfoId() As String
		Get
			Return Me.mOriginalPaymentInfoId
		End Get
		Set(ByVal value As String)
			Me.mOriginalPaymentInfoId = value
		End Set
	End Property

	Public Sub New()
		' The list is created here so callers can Add entries at once, though the setter can still
		' replace it, even with Nothing.
		Me.mTransactionInfo = New List(Of TransactionInfo)()
	End Sub

	Public Property TransactionInfo() As List(Of TransactionInfo)
		Get
			Return Me.mTransactionInfo
		End Get
		Set(ByVal value As List(Of TransactionInfo))
			Me.mTransactionInfo = value
		End Set
	End Property
End Class
