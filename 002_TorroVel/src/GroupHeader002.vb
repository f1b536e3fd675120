''' <summary>
''' Holds three strings for a group header, a message id, a creation timestamp and a debtor agent
''' BIC, and each property stores and returns its value unchanged.
''' </summary>
Public Class GroupHeader002
	Private mMsgId As String
	Private mCreationDateTime As String
	Private mDebtorAgentBIC As String

	Public Property MsgId() As String
		Get
			Return Me.mMsgId
		End Get
		Set(ByVal value As String)
			Me.mMsgId = value
		End Set
	End Property

	Public Property CreationDateTime() As String
		Get
			Return Me.mCreationDateTime
		End Get
		Set(ByVal value As String)
			Me.mCreationDateTime = value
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
End Class
