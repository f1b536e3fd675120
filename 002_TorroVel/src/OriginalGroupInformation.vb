''' <summary>
''' Holds four strings about an original message group: its message id, message name id, group
''' status and originator. Each property stores and returns whatever is set, and each value is
''' Nothing until it is assigned.
''' </summary>
Public Class OriginalGroupInformation
	Private mOriginalMessageId As String
	Private mOriginalMessageNameId As String
	''' <summary>
	''' This is free text, and nothing here limits it to a fixed set of status values.
	''' </summary>
	Private mGroupStatus As String
	Private mOriginator As String

	Public Property OriginalMessageId() As String
		Get
			Return Me.mOriginalMessageId
		End Get
		Set(ByVal value As String)
			Me.mOriginalMessageId = value
		End Set
	End Property

	Public Property OriginalMessageNameId() As String
		Get
			Return Me.mOriginalMessageNameId
		End Get
		Set(ByVal value As String)
			Me.mOriginalMessageNameId = value
		End Set
	End Property

	Public Property GroupStatus() As String
		Get
			Return Me.mGroupStatus
		End Get
		Set(ByVal value As String)
			Me.mGroupStatus = value
		End Set
	End Property

	Public Property Originator() As String
		Get
			Return Me.mOriginator
		End Get
		Set(ByVal value As String)
			Me.mOriginator = value
		End Set
	End Property
End Class
