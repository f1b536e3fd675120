''' <summary>
''' Holds the header of a direct debit initiation as Pain008File reads and writes it: the message
''' id, creation timestamp, transaction count, control sum, and the initiating party's identifier
''' and scheme name.
''' </summary>
Public Class GroupHeader008
	Private mMsgId As String
	Private mCreationDateTime As String
	''' <summary>
	''' This is only the stored value; Pain008File writes it out as given and never recounts the
	''' transactions.
	''' </summary>
	Private mNumberOfTxons As Int32
	''' <summary>
	''' Being a Double, the control sum is binary floating point, and only Pain008File converts it
	''' from or to text with a period as the decimal separator.
	''' </summary>
	Private mControlSum As Double
	Private mInitiatingPartyOtherId As String
	Private mSchemeNameProprietary As String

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

	Public Property NumberOfTxons() As Int32
		Get
			Return Me.mNumberOfTxons
		End Get
		Set(ByVal value As Int32)
			Me.mNumberOfTxons = value
		End Set
	End Property

	Public Property ControlSum() As Double
		Get
			Return Me.mControlSum
		End Get
		Set(ByVal value As Double)
			Me.mControlSum = value
		End Set
	End Property

	Public Property initiatingPartyOtherId() As String
		Get
			Return Me.mInitiatingPartyOtherId
		End Get
		Set(ByVal value As String)
			Me.mInitiatingPartyOtherId = value
		End Set
	End Property

	Public Property SchemeNameProprietary() As String
		Get
			Return Me.mSchemeNameProprietary
		End Get
		Set(ByVal value As String)
			Me.mSchemeNameProprietary = value
		End Set
	End Property
End Class
