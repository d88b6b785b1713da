' Three small wrappers serialize one value each to JSON: an error message text, a string or a
' boolean. Opt-in serialization means only the members marked with JsonProperty are written. Each
' constructor fills the backing field that its property then reads and writes.
Imports Newtonsoft.Json

<JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
Public Class APIErrorMessage

	Private _Message As String
	<JsonProperty(PropertyName:="Message")> _
	Public Property Message() As String
		Get
			Return Me._Message
		End Get
		Set(ByVal Value As String)
			Me._Message = Value
		End Set
	End Property

	Public Sub New(ByVal Message As String)
		Me._Message = Message
	End Sub

End Class

<JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
Public Class APIStringItem

	Public Sub New(ByVal Value As String)
		Me._Value = Value
	End Sub

	Private _Value As String
	<JsonProperty(PropertyName:="Value")> _
	Public Property Value() As String
		Get
			Return Me._Value
		End Get
		Set(ByVal Value As String)
			Me._Value = Value
		End Set
	End Property

End Class

''' <summary>
''' APIStringItem and APIBooleanItem both emit their value under the key "Value", so a client tells
''' them apart only by the JSON type of that value.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
Public Class APIBooleanItem

	Public Sub New(ByVal Value As Boolean)
		Me._Value = Value
	End Sub

	Private _Value As Boolean
	<JsonProperty(PropertyName:="Value")> _
	Public Property Value() As Boolean
		Get
			Return Me._Value
		End Get
		Set(ByVal Value As Boolean)
			Me._Value = Value
		End Set
	End Property

End Class
